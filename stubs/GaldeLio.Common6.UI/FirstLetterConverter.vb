' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

''' <summary>The first letter of the text.</summary>
Partial Public Class FirstLetterConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Dim text = If(value?.ToString, "")
    Return If(text = "", "", text.Substring(0, 1))
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class
