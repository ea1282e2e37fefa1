' Two converters live here. The first passes values to the target unchanged but writes empty input
' back as Nothing, so a cleared field stores no value instead of an empty string. The second
' reports whether a number is non-zero.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
''' <summary>
''' Converts empty values back to nothing
''' </summary>
Public Class NullableValueConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return value
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' Any value whose ToString is empty counts as empty, not only strings. Whitespace such as " "
    ' is kept.
    If value Is Nothing OrElse String.IsNullOrEmpty(value.ToString()) Then
      Return Nothing
    Else
      Return value
    End If
  End Function
End Class

''' <summary>
''' Tests if a number is not zero
''' </summary>
Public Class NumberHasValueConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If IsNumeric(value) Then
      If CDbl(value) = 0 Then
        Return False
      Else
        Return True
      End If
    End If
    ' Input that is not numeric, including Nothing, yields UnsetValue, so the binding falls back
    ' instead of reading False.
    Return DependencyProperty.UnsetValue
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class
