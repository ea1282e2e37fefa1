Imports GaldeLio.MyriadCore6
' Stand-in for GaldeLio.MyriadDatabaseCore6's media item record, kept as JSON by MyriadMedia.
Partial Public Class MediaItem
  Public Property MediaId As Integer
  Public Property Title As String
  Public Property ItemType As MediaItemTypes
  Public Property ContentType As MediaContentTypesEnum = MediaContentTypesEnum.Audio
  ''' <summary>The content file's name in the media folder.</summary>
  Public Property ContentFile As String
  Public Property LastModifiedDateTime As Date?
  Public Property IsDeleted As Boolean
  Public Property DeletedDateUtc As Date?
  <Newtonsoft.Json.JsonIgnore> Public Property ContentExists As ContentExistsEnum
  <Newtonsoft.Json.JsonIgnore> Friend Property MediaFolder As String

  Public Sub CheckContentExists()
    ContentExists = If(ContentFile IsNot Nothing AndAlso IO.File.Exists(IO.Path.Combine(MediaFolder, ContentFile)), ContentExistsEnum.Yes, ContentExistsEnum.No)
  End Sub
End Class
