' Stand-in for the Myriad media library: media items are kept in MediaItems.json in the database
' folder and their audio is copied into its Media folder, named after the media id.
Imports System.IO
Imports GaldeLio.Common6
Imports Newtonsoft.Json

Partial Public Class MyriadMedia

  Private Shared ReadOnly _Lock As New Object
  Private ReadOnly _DataFolder As String

  Friend Sub New(dataFolder As String)
    _DataFolder = dataFolder
  End Sub

  Public ReadOnly Property MediaFolder As String
    Get
      Return Path.Combine(_DataFolder, "Media")
    End Get
  End Property

  Friend Class MediaRecord
    Public Property MediaId As Integer
    Public Property Title As String
    Public Property ItemType As String
    Public Property AudioFile As String
    Public Property SourceFile As String
    Public Property ImportedUtc As Date
  End Class

  ''' <summary>
  ''' Imports the file as a new media item with the first free id from firstId (above the highest
  ''' id when firstId is 0), no higher than lastId when lastId is above 0. Returns the media id.
  ''' </summary>
  Public Function ImportMediaFileAsync(sourceFile As String, title As String, itemType As String, firstId As Integer, lastId As Integer) As Task(Of IntegerResult)
    Return Task.Run(
      Function()
        Try
          SyncLock _Lock
            Dim itemsFile = Path.Combine(_DataFolder, "MediaItems.json")
            Dim items = If(File.Exists(itemsFile), JsonConvert.DeserializeObject(Of List(Of MediaRecord))(File.ReadAllText(itemsFile)), New List(Of MediaRecord))
            Dim id As Integer
            If firstId <= 0 Then
              id = If(items.Count = 0, 1, items.Max(Function(i) i.MediaId) + 1)
            Else
              id = firstId
              Do While items.Any(Function(i) i.MediaId = id)
                id += 1
              Loop
            End If
            If lastId > 0 AndAlso id > lastId Then
              Return New IntegerResult With {.FailMessage = $"There is no free media id left from {firstId} to {lastId}."}
            End If
            Directory.CreateDirectory(MediaFolder)
            Dim audioFile = Path.Combine(MediaFolder, $"{id}{Path.GetExtension(sourceFile)}")
            File.Copy(sourceFile, audioFile, True)
            items.Add(New MediaRecord With {.MediaId = id, .Title = title, .ItemType = itemType, .AudioFile = audioFile, .SourceFile = sourceFile, .ImportedUtc = Date.UtcNow})
            File.WriteAllText(itemsFile, JsonConvert.SerializeObject(items, Formatting.Indented))
            Return New IntegerResult(id)
          End SyncLock
        Catch ex As Exception
          Return New IntegerResult($"Importing '{sourceFile}' failed: {ex.Message}", ex)
        End Try
      End Function)
  End Function

End Class
