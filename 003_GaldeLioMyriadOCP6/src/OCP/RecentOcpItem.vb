Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadOCP6.Formats

Namespace OCP

    ''' <summary>A row of a station's history: an item that was set as the current item.</summary>
    Public Class RecentOcpItem

        ''' <summary>
        ''' Each value is read once here, so the row keeps what the item held when it became
        ''' current.
        ''' </summary>
        Public Sub New(item As OcpLogItem)
            ' Date.MinValue means the item has no estimated start, so the row uses the local time
            ' now; otherwise the UTC estimate is converted, so StartTime is local in both cases.
            StartTime = If(item.GetBaseEstimatedStartDateTimeUtc = Date.MinValue, Date.Now, item.GetBaseEstimatedStartDateTimeUtc.ToLocalTime)
            Title = item.Title
            Artist = item.ArtistNames
            ItemType = item.ItemType
            MediaId = item.MediaId
        End Sub

        Public ReadOnly Property StartTime As Date
        Public ReadOnly Property Title As String
        Public ReadOnly Property Artist As String
        Public ReadOnly Property ItemType As MediaItemTypes
        Public ReadOnly Property MediaId As Integer

    End Class

End Namespace
