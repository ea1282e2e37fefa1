' Cuts a bound string to at most the number of characters given as the converter parameter. It
' works one way only.
Imports System.Windows.Data
''' <summary>
''' This Converter strips Value down to the number of chars in Parameter
''' </summary>
Friend Class PrefixValueConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
    If String.IsNullOrWhiteSpace(CStr(value)) Then Return Nothing
    Dim s As String = value.ToString()
    Dim n As Integer
    ' With "abcdef" and parameter 3 this returns "abc". A parameter that is not an integer, or is
    ' not smaller than the length, returns the whole text.
    If Integer.TryParse(parameter.ToString(), n) AndAlso s.Length > n Then
      Return s.Substring(0, n)
    Else
      Return s
    End If
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotSupportedException()
  End Function
End Class
