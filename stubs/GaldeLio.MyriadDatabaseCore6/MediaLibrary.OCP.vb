' Stand-in for GaldeLio.MyriadDatabaseCore6's media storage (Myriad database): media.json in the data folder.
''' <summary>The media of the database: media.json (a list of media items) in its data folder.</summary>
Partial Public Class MediaLibrary

  Private ReadOnly _Database As MyriadDatabase

  Public Sub New(database As MyriadDatabase)
    _Database = database
  End Sub

  ''' <summary>The media item, or Nothing when there is none with that id.</summary>
  Public Function ReadItem(mediaId As Integer, stationAttributesId As Integer) As MediaItem
    Dim file = IO.Path.Combine(_Database.DataFolder, "media.json")
    If Not IO.File.Exists(file) Then Return Nothing
    Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of MediaItem))(IO.File.ReadAllText(file))?.FirstOrDefault(Function(m) m.MediaId = mediaId)
  End Function

End Class
