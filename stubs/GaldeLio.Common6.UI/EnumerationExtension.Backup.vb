' Stand-in for GaldeLio.Common6.UI's enum list helper: one choice with its description.
Partial Public Class EnumerationExtension
  Public Class EnumerationMember
    Public ReadOnly Property Value As [Enum]
    Public ReadOnly Property Description As String

    Public Sub New(value As [Enum])
      Me.Value = value
      Description = EnumDescription(value)
    End Sub

    Public Overrides Function ToString() As String
      Return Description
    End Function
  End Class
End Class
