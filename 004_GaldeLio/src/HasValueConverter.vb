' Two one-way converters turn whether a bound object exists into a Boolean. One returns True for
' any value that is not Nothing, and the other returns True only for Nothing. Neither looks at the
' content, so an empty string or a zero still counts as having a value, and ConvertBack throws on
' both.
Imports System.Globalization
Imports System.Windows.Data
''' <summary>
''' Tests if an object is not nothing
''' </summary>
Public Class ObjectHasValueConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If value Is Nothing Then Return False
    Return True
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class

Public Class ObjectIsNothingConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    Return value Is Nothing
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class
