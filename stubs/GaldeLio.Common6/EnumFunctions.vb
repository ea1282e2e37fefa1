' Stand-in for GaldeLio.Common6's EnumFunctions (GaldeLio library): an enum value's Description text.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Partial Public Module EnumFunctions

  ''' <summary>The value's Description attribute, or its name when it has none.</summary>
  <Extension>
  Public Function EnumDescription(value As [Enum]) As String
    Dim field = value.GetType.GetField(value.ToString)
    Dim attribute = CType(field?.GetCustomAttributes(GetType(DescriptionAttribute), False).FirstOrDefault, DescriptionAttribute)
    Return If(attribute?.Description, value.ToString)
  End Function

End Module
