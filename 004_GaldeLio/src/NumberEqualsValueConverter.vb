Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
''' <summary>
'''   Test if number is equal to parameter
'''   If Value is equal to parameter, convert to True.
'''   If ConvertBack is call and Value is true, convert back to parameter.
''' </summary>
Public Class NumberEqualsValueConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

    If Not IsNumeric(parameter) Then Return DependencyProperty.UnsetValue
    ' Both sides go through Double, so Integer 2 and Double 2.0 compare equal.
    Dim target As Double = CDbl(parameter)

    If Not IsNumeric(value) Then Return DependencyProperty.UnsetValue
    Dim source As Double = CDbl(value)

    Return source.Equals(target)

  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

    ' Any value other than True writes nothing back, so unchecking a button keeps the new choice.
    If Not value.Equals(True) Then Return Binding.DoNothing

    Return parameter 'Send back the parameter value (the target value)

  End Function

End Class
