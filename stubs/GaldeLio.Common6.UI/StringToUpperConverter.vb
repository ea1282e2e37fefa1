' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

''' <summary>The text in upper case.</summary>
Partial Public Class StringToUpperConverter
  Implements IValueConverter

  Public Shared ReadOnly Property Instance As New StringToUpperConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return If(value?.ToString, "").ToUpper(culture)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class
