' Three one-way converters test or clean up bound strings, and all of them treat whitespace-only
' text as empty. One reports whether there is text, one reports the opposite for use in
' DataTriggers, and one turns blank strings into Nothing. Each first checks that the value is a
' String, so each handles other types in its own way, as noted at its returns.
Imports System.Globalization
Imports System.Windows.Data
''' <summary>
'''   Tests if Value has a string value (not Nothing and has a length > 0)
''' </summary>
Public Class StringHasValueConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If TypeOf value Is String Then
      If String.IsNullOrWhiteSpace(CType(value, String)) Then
        Return False

      End If
      Return True
    End If
    ' Values that are not strings, including numbers and Nothing, report no text.
    Return False

  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class

''' <summary>
''' Sets a DataTrigger when string is null or empty
''' </summary>
Public Class StringIsNullOrWhiteSpaceConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If TypeOf value Is String Then
      Return String.IsNullOrWhiteSpace(CType(value, String))
    End If
    ' Anything that is not a String, Nothing included, counts as blank. So this converter always
    ' returns the opposite of StringHasValueConverter.
    Return True
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class
''' <summary>
''' Converts empty strings to nothing
''' </summary>
Public Class EmptyStringToNullConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If TypeOf value Is String Then
      Dim str = CType(value, String)
      If String.IsNullOrWhiteSpace(str) Then
        Return Nothing
      Else
        Return str
      End If
    End If
    ' Values that are not strings pass through untouched, so a number stays a number rather than
    ' becoming Nothing.
    Return value

  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Throw New NotImplementedException()
  End Function
End Class
