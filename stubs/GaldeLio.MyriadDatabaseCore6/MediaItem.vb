' Stand-in for GaldeLio.MyriadDatabaseCore6's media item record, kept as JSON by MyriadMedia.
Imports GaldeLio.MyriadCore6
Partial Public Class MediaItem
  Public Property MediaId As Integer
  Public Property Title As String = ""
  Public Property Artist As String = ""
  Public Property TotalLength As TimeSpan
  Public Property ItemType As MediaItemTypes
  Public Property ContentType As MediaContentTypesEnum = MediaContentTypesEnum.Audio
  ''' <summary>The content file's name in the media folder.</summary>
  Public Property ContentFile As String
  Public Property LastModifiedDateTime As Date?
  Public Property IsDeleted As Boolean
  Public Property DeletedDateUtc As Date?
  <Newtonsoft.Json.JsonIgnore> Public Property ContentExists As ContentExistsEnum
  <Newtonsoft.Json.JsonIgnore> Friend Property MediaFolder As String

  ''' <summary>The item as XML (mediaId, itemType, title, artist, duration in seconds).</summary>
  Public Function Xml(contentsType As FieldContentsTypeEnum) As String
    Return New XElement("mediaItem", New XElement("mediaId", MediaId), New XElement("itemType", ItemType.ToString), New XElement("title", Title),
                        New XElement("artist", Artist), New XElement("duration", CInt(TotalLength.TotalSeconds))).ToString
  End Function

  Public Function DeepCopy() As MediaItem
    Return CType(MemberwiseClone(), MediaItem)
  End Function

  Public Sub CheckContentExists()
    ContentExists = If(ContentFile IsNot Nothing AndAlso IO.File.Exists(IO.Path.Combine(MediaFolder, ContentFile)), ContentExistsEnum.Yes, ContentExistsEnum.No)
  End Sub
End Class
