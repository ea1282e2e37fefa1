' Stand-in for GaldeLio.Common6's enum helpers.
Partial Public Module EnumFunctions

  ''' <summary>The value's Description attribute, else its name.</summary>
  Public Function EnumDescription(value As [Enum]) As String
    Dim field = value.GetType().GetField(value.ToString())
    Dim attr = If(field Is Nothing, Nothing, CType(Attribute.GetCustomAttribute(field, GetType(ComponentModel.DescriptionAttribute)), ComponentModel.DescriptionAttribute))
    Return If(attr?.Description, value.ToString())
  End Function

End Module
