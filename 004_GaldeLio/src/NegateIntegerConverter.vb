' Flips an integer's sign in both directions, so one converter serves a two-way binding between a
' value and its negation.
Imports System.Globalization
Imports System.Windows.Data
''' <summary>
''' Negates an integer value
''' </summary>
Public Class NegateIntegerConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    Try
      ' CInt rounds half to even, so 2.5 gives -2. Nothing converts to 0, and any value that fails
      ' to convert, or whose negation overflows, returns 0.
      Return 0 - CInt(value)
    Catch ex As Exception
      Return 0
    End Try
  End Function

  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
    Try
      Return 0 - CInt(value)
    Catch ex As Exception
      Return 0
    End Try
  End Function
End Class
