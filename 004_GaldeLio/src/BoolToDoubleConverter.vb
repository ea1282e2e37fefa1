' Maps a bound boolean to a number, one-way: True yields the converter parameter as a Double and
' False yields 0.0.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
''' <summary>
''' Converts the boolean value of the element to a number
''' </summary>
<System.Windows.Data.ValueConversion(GetType(Boolean), GetType([Double]))>
Public Class BoolToDoubleConverter
  Implements IValueConverter
  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Try
      ' With value True and parameter 12 this gives 12.0. The If operator evaluates only the
      ' chosen branch, so a False value returns 0.0 without ever reading the parameter.
      Return If(CBool(value), System.Convert.ToDouble(parameter), 0.0)
    Catch
      Return DependencyProperty.UnsetValue
    End Try
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Nothing
  End Function
End Class
