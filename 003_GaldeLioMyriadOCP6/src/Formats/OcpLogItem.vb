Imports GaldeLio.MyriadCore6

Namespace Formats

    ''' <summary>
    ''' An item of the station's log as OCP sends it: the media item (title, artist), the artists,
    ''' type and the estimated start time.
    ''' </summary>
    Public Class OcpLogItem

        Public Sub New()
        End Sub

        ''' <summary>A copy of source; an empty item when source is Nothing.</summary>
        Public Sub New(source As OcpLogItem)
            If source Is Nothing Then Return
            MediaItem = source.MediaItem?.Copy
            MediaId = source.MediaId
            ItemType = source.ItemType
            Notes = source.Notes
            Duration = source.Duration
            Artists = source.Artists.Select(Function(a) New ArtistInfo(a.ArtistId, a.ArtistName)).ToList
            _BaseEstimatedStartDateTimeUtc = source._BaseEstimatedStartDateTimeUtc
        End Sub

        ''' <summary>A log item for a media item received from the playout.</summary>
        Public Shared Function FromMediaItem(mediaItem As OcpMediaItem) As OcpLogItem
            Dim result As New OcpLogItem With {.MediaItem = mediaItem, .MediaId = mediaItem.MediaId, .ItemType = mediaItem.ItemType,
                .Notes = mediaItem.Notes, .Duration = mediaItem.Duration}
            If Not String.IsNullOrEmpty(mediaItem.Event?.Artist) Then result.AddArtist(0, mediaItem.Event.Artist)
            result.SetBaseEstimatedStartDateTimeUtc(If(mediaItem.StartTimeUtc = Date.MinValue, Date.UtcNow, mediaItem.StartTimeUtc))
            Return result
        End Function

        Public Property MediaItem As New OcpMediaItem
        Public Property MediaId As Integer
        Public Property ItemType As MediaItemTypes
        Public Property Notes As String = ""
        Public Property Duration As TimeSpan
        Public Property Artists As New List(Of ArtistInfo)

        Public Sub AddArtist(artistId As Integer, artistName As String)
            Artists.Add(New ArtistInfo(artistId, artistName))
        End Sub

        Public ReadOnly Property Title As String
            Get
                Return If(MediaItem?.Event?.Title, "")
            End Get
        End Property

        ''' <summary>The media item's artist (the one the now-playing editor edits, also when cleared), or the artists' names joined with " / " without a media item event.</summary>
        Public ReadOnly Property ArtistNames As String
            Get
                If MediaItem?.Event IsNot Nothing Then Return If(MediaItem.Event.Artist, "")
                Return String.Join(" / ", Artists.Select(Function(a) a.ArtistName).Where(Function(n) Not String.IsNullOrWhiteSpace(n)))
            End Get
        End Property

        Private _BaseEstimatedStartDateTimeUtc As Date
        Public Function GetBaseEstimatedStartDateTimeUtc() As Date
            Return _BaseEstimatedStartDateTimeUtc
        End Function
        Public Sub SetBaseEstimatedStartDateTimeUtc(value As Date)
            _BaseEstimatedStartDateTimeUtc = value
        End Sub

        ''' <summary>True when both are the same media with the same title and artists (the start time aside).</summary>
        Public Function IsSameItem(other As OcpLogItem) As Boolean
            Return other IsNot Nothing AndAlso other.MediaId = MediaId AndAlso other.Title = Title AndAlso other.ArtistNames = ArtistNames AndAlso other.ItemType = ItemType
        End Function

    End Class

End Namespace
