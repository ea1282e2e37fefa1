' Stand-in for GaldeLio.MyriadMediaEngineCore6.UI's connection status colour (Myriad media engine UI):
' green for a status code of 2xx, red otherwise.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Public Class HttpConnectionStatusToColourConverter
  Implements IValueConverter

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    Dim code As Integer
    Return If(Integer.TryParse(If(value?.ToString, ""), code) AndAlso code >= 200 AndAlso code < 300, Brushes.Green, Brushes.Red)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Return Binding.DoNothing
  End Function

End Class
