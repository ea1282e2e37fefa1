' Stand-in for GaldeLio.Common6.UI's EnumerationExtension (GaldeLio library): an enum value with
' its description, as lists of enum choices show it.
Partial Public Class EnumerationExtension

  Public Class EnumerationMember

    Public Sub New(value As Object)
      Me.Value = value
      Description = If(TypeOf value Is [Enum], GaldeLio.Common6.EnumFunctions.EnumDescription(CType(value, [Enum])), value?.ToString)
    End Sub

    Public ReadOnly Property Value As Object
    Public ReadOnly Property Description As String

  End Class

End Class
