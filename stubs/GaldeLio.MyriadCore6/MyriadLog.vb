' Stand-in for GaldeLio.MyriadCore6's MyriadLog (Myriad playout core): fills a log item from a
' media item. It copies the media id, type, title, artist and length the log item has room for.
Partial Public Class MyriadLog

  Public Enum FillLogItemChainTypeEnum
    All
  End Enum

  ''' <summary>logItem: an OCP log item; mediaItem: a database or OCP media item (Nothing clears the log item).</summary>
  Public Shared Sub FillLogItemFromMediaItem(logItem As Object, mediaItem As Object, itemType As MediaItemTypes, chainType As FillLogItemChainTypeEnum,
                                             database As Object, stationId As Integer, stationAttributesId As Integer)
    Dim title = "", artist = "", length = TimeSpan.Zero, mediaId = 0
    If mediaItem IsNot Nothing Then
      mediaId = mediaItem.MediaId
      If HasMember(mediaItem, "Event") Then
        title = mediaItem.Event.Title
        artist = mediaItem.Event.Artist
        length = mediaItem.Duration
      Else
        title = mediaItem.Title
        artist = mediaItem.Artist
        length = mediaItem.TotalLength
      End If
    End If
    logItem.MediaId = mediaId
    logItem.ItemType = itemType
    logItem.Duration = length
    logItem.Artists.Clear()
    If Not String.IsNullOrEmpty(artist) Then logItem.AddArtist(0, artist)
    logItem.MediaItem.MediaId = mediaId
    logItem.MediaItem.ItemType = itemType
    logItem.MediaItem.Event.Title = title
    logItem.MediaItem.Event.Artist = artist
    logItem.MediaItem.Duration = length
  End Sub

  Private Shared Function HasMember(value As Object, name As String) As Boolean
    Return value.GetType.GetProperty(name) IsNot Nothing
  End Function

End Class
