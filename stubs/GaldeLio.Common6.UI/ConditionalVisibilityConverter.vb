' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

Namespace Global.GaldeLio.Common6.Converters

  ''' <summary>Visible when the value equals the parameter (or is True when there is none), collapsed otherwise.</summary>
  Partial Public Class ConditionalVisibilityConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Dim shown = If(parameter Is Nothing, Equals(value, True), String.Equals(value?.ToString, parameter.ToString, StringComparison.OrdinalIgnoreCase))
      Return If(shown, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Binding.DoNothing
    End Function

  End Class

End Namespace
