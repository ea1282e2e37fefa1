' Stand-in for GaldeLio.MyriadDatabaseCore6's media store: each item is <id>.json plus its content
' file (<id>.<ext>) in the database's Media folder. An imported file becomes the item with the next
' free id. A deleted item keeps its record, marked deleted. Transport files are zips holding
' "item.json" and the content file under "content/".
Imports System.IO
Imports System.IO.Compression
Imports Newtonsoft.Json
Partial Public Class MyriadMedia
  Private ReadOnly _database As MyriadDatabase
  Private Shared ReadOnly _lock As New Object

  Public Class ImportTransportFileParams
    <Flags> Public Enum ImportFlags
      None = 0
    End Enum
    Public Property Flags As ImportFlags
    Public Property PreserveLastModifiedDate As Boolean
    Public Sub New(flags As ImportFlags)
      Me.Flags = flags
    End Sub
  End Class

  Public Class ExportFileParams
    <Flags> Public Enum ExportFlags
      None = 0
      UseLocalCopySourceSystem = 1
    End Enum
    Public Property Flags As ExportFlags
  End Class

  Public Class ExportTransportFileParams
    Inherits ExportFileParams
    Public Property CompressionLevel As CompressionLevel = CompressionLevel.Optimal
    Public Property Progress As Common6.ProgressClass
  End Class

  Public Class ImportMediaFileResult
    Public Property Success As Boolean
    Public Property MediaItem As MediaItem
    Public Property FailureReason As String
  End Class

  Public Class ReadItemStatusResult
    Public Property ItemStatus As Common6.MyriadMediaStatusEnum
    Public Property LastModifiedUtc As Date
  End Class

  Public Sub New(database As MyriadDatabase)
    _database = database
  End Sub

  Public ReadOnly Property MediaFolder As String
    Get
      Return Path.Combine(_database.DatabaseFolder, "Media")
    End Get
  End Property

  Private Function RecordPath(mediaId As Integer) As String
    Return Path.Combine(MediaFolder, $"{mediaId}.json")
  End Function

  Private Function ReadRecord(file As String) As MediaItem
    Dim item = JsonConvert.DeserializeObject(Of MediaItem)(IO.File.ReadAllText(file))
    item.MediaFolder = MediaFolder
    Return item
  End Function

  ''' <summary>Nothing when there is no such item.</summary>
  Public Function ReadItem(mediaId As Integer, includeDeleted As Boolean) As MediaItem
    SyncLock _lock
      Dim file = RecordPath(mediaId)
      If Not IO.File.Exists(file) Then Return Nothing
      Dim item = ReadRecord(file)
      Return If(item.IsDeleted AndAlso Not includeDeleted, Nothing, item)
    End SyncLock
  End Function

  ''' <summary>The item as a station sees it (the stand-in keeps one set of attributes for all stations).</summary>
  Public Function ReadItem(mediaId As Integer, stationAttributesId As Integer) As MediaItem
    Return ReadItem(mediaId, False)
  End Function

  Public Sub WriteItem(item As MediaItem)
    SyncLock _lock
      Directory.CreateDirectory(MediaFolder)
      File.WriteAllText(RecordPath(item.MediaId), JsonConvert.SerializeObject(item))
    End SyncLock
  End Sub

  Private Function ReadAll() As List(Of MediaItem)
    SyncLock _lock
      If Not Directory.Exists(MediaFolder) Then Return New List(Of MediaItem)
      Return Directory.GetFiles(MediaFolder, "*.json").Select(AddressOf ReadRecord).OrderBy(Function(m) m.MediaId).ToList
    End SyncLock
  End Function

  ''' <summary>Items (deleted ones too) last changed after the date.</summary>
  Public Function ReadItemsChangedSince(sinceUtc As Date) As List(Of MediaItem)
    Return ReadAll().Where(Function(m) m.LastModifiedDateTime.GetValueOrDefault > sinceUtc).ToList
  End Function

  Public Function ReadItemsDeletedSince(sinceUtc As Date) As List(Of MediaItem)
    Return ReadAll().Where(Function(m) m.IsDeleted AndAlso m.DeletedDateUtc.GetValueOrDefault > sinceUtc).ToList
  End Function

  ''' <summary>Nothing when there is no record; a deleted record has the Deleted flag.</summary>
  Public Function ReadItemStatusAsync(mediaId As Integer, includeDeleted As Boolean) As Task(Of ReadItemStatusResult)
    Dim item = ReadItem(mediaId, includeDeleted)
    If item Is Nothing Then Return Task.FromResult(Of ReadItemStatusResult)(Nothing)
    Return Task.FromResult(New ReadItemStatusResult With {
      .ItemStatus = If(item.IsDeleted, Common6.MyriadMediaStatusEnum.Deleted, Common6.MyriadMediaStatusEnum.None),
      .LastModifiedUtc = item.LastModifiedDateTime.GetValueOrDefault})
  End Function

  ''' <summary>Forgets the deleted items (their records and content), so no deletion is passed on again.</summary>
  Public Sub RemoveChangedAndDeletedMediaItemInformation()
    For Each item In ReadAll().Where(Function(m) m.IsDeleted)
      SyncLock _lock
        If item.ContentFile IsNot Nothing Then File.Delete(Path.Combine(MediaFolder, item.ContentFile))
        File.Delete(RecordPath(item.MediaId))
      End SyncLock
    Next
  End Sub

  ''' <summary>Marks the item deleted; False when there is no such item.</summary>
  Public Function DeleteItemAsync(mediaId As Integer, deletedBy As Object, includeDeleted As Boolean) As Task(Of Boolean)
    Dim item = ReadItem(mediaId, includeDeleted)
    If item Is Nothing Then Return Task.FromResult(False)
    item.IsDeleted = True
    item.DeletedDateUtc = Date.UtcNow
    WriteItem(item)
    Return Task.FromResult(True)
  End Function

  Public Function ExportTransportFileAsync(mediaId As Integer, transportFile As String, params As ExportTransportFileParams) As Task(Of Boolean)
    Dim item = ReadItem(mediaId, False)
    If item Is Nothing Then Return Task.FromResult(False)
    item.CheckContentExists()
    If item.ContentExists <> MyriadCore6.ContentExistsEnum.Yes Then Return Task.FromResult(False)
    If File.Exists(transportFile) Then File.Delete(transportFile)
    Using zip = ZipFile.Open(transportFile, ZipArchiveMode.Create)
      Using writer = New StreamWriter(zip.CreateEntry("item.json", params.CompressionLevel).Open())
        writer.Write(JsonConvert.SerializeObject(item))
      End Using
      zip.CreateEntryFromFile(Path.Combine(MediaFolder, item.ContentFile), "content/" & item.ContentFile, params.CompressionLevel)
    End Using
    If params.Progress IsNot Nothing Then params.Progress.CurrentActionProgress = 100
    Return Task.FromResult(True)
  End Function

  ''' <summary>Puts the zip's item back as mediaId, with its content file.</summary>
  Public Function ImportTransportFileAsync(mediaId As Integer, transportFile As String, params As ImportTransportFileParams, overwrite As Boolean) As Task(Of ImportMediaFileResult)
    Try
      Using zip = ZipFile.OpenRead(transportFile)
        Dim entry = zip.GetEntry("item.json")
        If entry Is Nothing Then Return Task.FromResult(New ImportMediaFileResult With {.FailureReason = "Not a transport file"})
        Dim item As MediaItem
        Using reader = New StreamReader(entry.Open())
          item = JsonConvert.DeserializeObject(Of MediaItem)(reader.ReadToEnd())
        End Using
        Directory.CreateDirectory(MediaFolder)
        Dim content = zip.Entries.FirstOrDefault(Function(e) e.FullName.StartsWith("content/"))
        item.ContentFile = If(content Is Nothing, Nothing, mediaId & Path.GetExtension(content.Name))
        content?.ExtractToFile(Path.Combine(MediaFolder, item.ContentFile), True)
        item.MediaId = mediaId
        item.MediaFolder = MediaFolder
        item.IsDeleted = False
        item.DeletedDateUtc = Nothing
        If Not params.PreserveLastModifiedDate OrElse item.LastModifiedDateTime Is Nothing Then item.LastModifiedDateTime = Date.UtcNow
        WriteItem(item)
        Return Task.FromResult(New ImportMediaFileResult With {.Success = True, .MediaItem = item})
      End Using
    Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is InvalidDataException OrElse TypeOf ex Is JsonException
      Return Task.FromResult(New ImportMediaFileResult With {.FailureReason = ex.Message})
    End Try
  End Function

  ''' <summary>
  ''' Imports the file as a new media item with the first free id from firstId (above the highest
  ''' id when firstId is 0), no higher than lastId when lastId is above 0. Returns the media id.
  ''' </summary>
  Public Function ImportMediaFileAsync(sourceFile As String, title As String, itemType As String, firstId As Integer, lastId As Integer) As Task(Of Common6.IntegerResult)
    Return Task.Run(
      Function()
        Try
          SyncLock _lock
            Dim ids = ReadAll().Select(Function(m) m.MediaId).ToList()
            Dim id = If(firstId <= 0, If(ids.Count = 0, 1, ids.Max() + 1), firstId)
            Do While ids.Contains(id)
              id += 1
            Loop
            If lastId > 0 AndAlso id > lastId Then
              Return New Common6.IntegerResult With {.FailMessage = $"There is no free media id left from {firstId} to {lastId}."}
            End If
            Directory.CreateDirectory(MediaFolder)
            Dim item As New MediaItem With {.MediaId = id, .Title = title, .ContentFile = $"{id}{Path.GetExtension(sourceFile)}", .LastModifiedDateTime = Date.UtcNow}
            Dim type As MyriadCore6.MediaItemTypes
            If [Enum].TryParse(itemType, True, type) Then item.ItemType = type
            File.Copy(sourceFile, Path.Combine(MediaFolder, item.ContentFile), True)
            WriteItem(item)
            Return New Common6.IntegerResult(id)
          End SyncLock
        Catch ex As Exception
          Return New Common6.IntegerResult($"Importing '{sourceFile}' failed: {ex.Message}", ex)
        End Try
      End Function)
  End Function
End Class
