Imports System.Globalization
Imports System.Windows.Data
Imports GaldeLio.MyriadOCP6.Formats

''' <summary>True for False and False for True.</summary>
Public Class InvertedBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Any value that is not a Boolean, including Nothing, converts to True.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' ConvertBack applies the same inversion, so a two-way binding round-trips.
        Return Not (TypeOf value Is Boolean AndAlso CBool(value))
    End Function

End Class

''' <summary>A log item as one line: "artist - title (type, m:ss)".</summary>
Public Class LogItemToSummaryStringConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing or any other type gives an empty string.
        Dim item = TryCast(value, OcpLogItem)
        If item Is Nothing Then Return ""
        ' Empty parts are skipped, so a missing artist gives just the title with no " - ".
        Dim names = String.Join(" - ", {item.ArtistNames, item.Title}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        ' Minutes come from TotalMinutes, so an hour-long item is not wrapped: 1 h 2 min 5 s shows
        ' as "62:05".
        Return $"{names} ({item.ItemType}, {Math.Floor(item.Duration.TotalMinutes)}:{item.Duration.Seconds:00})"
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The converter is one-way; Binding.DoNothing leaves the source unchanged.
        Return Binding.DoNothing
    End Function

End Class
