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

Partial Public Class MyriadDatabase

  Public ReadOnly Property Media As MediaLibrary
    Get
      Return New MediaLibrary(Me)
    End Get
  End Property

  ''' <summary>Each station has its own attributes set, numbered as the station.</summary>
  Public Function GetStationAttributesId(stationId As Integer) As Integer
    Return stationId
  End Function

End Class
