' Stand-in for GaldeLio.MyriadDatabaseCore6's media item (Myriad database): the fields OCP reads.
Imports GaldeLio.MyriadCore6

Partial Public Class MediaItem

  Public Property MediaId As Integer
  Public Property ItemType As MediaItemTypes
  Public Property Title As String = ""
  Public Property Artist As String = ""
  Public Property TotalLength As TimeSpan

  ''' <summary>The item as XML (mediaId, itemType, title, artist, duration in seconds).</summary>
  Public Function Xml(contentsType As FieldContentsTypeEnum) As String
    Return New XElement("mediaItem", New XElement("mediaId", MediaId), New XElement("itemType", ItemType.ToString), New XElement("title", Title),
                        New XElement("artist", Artist), New XElement("duration", CInt(TotalLength.TotalSeconds))).ToString
  End Function

  Public Function DeepCopy() As MediaItem
    Return CType(MemberwiseClone(), MediaItem)
  End Function

End Class

