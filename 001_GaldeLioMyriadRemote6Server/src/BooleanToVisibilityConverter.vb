Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' True shows the element, False collapses it; usable straight from XAML as a markup extension.
''' </summary>
Public Class BooleanToVisibilityConverter
  Inherits MarkupExtension
  Implements IValueConverter

  ''' <summary>
  ''' Returning the converter itself lets XAML set it directly as a binding's Converter, without
  ''' declaring it as a resource first.
  ''' </summary>
  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return Me
  End Function

  Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
    ' Nothing, False and any value that isn't a Boolean all give Collapsed, which also removes the
    ' element from layout.
    Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Visible, Visibility.Collapsed)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' Only Visible converts back to True; Hidden, Collapsed and values that aren't a Visibility
    ' all give False.
    Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
  End Function

End Class
