' Shifts date-times between UTC and local time for display. Convert reads the value's text as UTC
' and returns local time, and ConvertBack does the reverse. Both directions turn the value to text
' with ToString and read it back with DateTime.Parse under the current culture. Text that cannot
' be parsed yields UnsetValue.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
''' <summary>
''' Converts a UTC DateTime string to a Local DateTime 
''' </summary>
Public Class UtcToLocalDateTimeConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
    If value Is Nothing Then
      Return Nothing
    End If

    Try

      Dim utcDateTime = DateTime.Parse(value.ToString())
      ' SpecifyKind relabels the parsed time without shifting it, so 10:00 becomes 10:00 UTC
      ' before ToLocalTime applies the machine's offset.
      utcDateTime = DateTime.SpecifyKind(utcDateTime, DateTimeKind.Utc)
      Return utcDateTime.ToLocalTime()
    Catch ex As Exception
      Return DependencyProperty.UnsetValue
    End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      If value Is Nothing Then
        Return Nothing
      End If
      Try
        Dim localDateTime = DateTime.Parse(value.ToString())
        localDateTime = DateTime.SpecifyKind(localDateTime, DateTimeKind.Local)
        Return localDateTime.ToUniversalTime()
      Catch ex As Exception
        Return DependencyProperty.UnsetValue
      End Try
    End Function
  End Class
