' Stand-in for the database library's importer group storage: one JSON file per group in the
' database folder's ImporterGroups folder, named after the group's reference.
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports Newtonsoft.Json

Namespace ImporterGroups.Storage

  Public Class ImporterGroupStorage

    Private Shared ReadOnly _Lock As New Object
    Private ReadOnly _Folder As String

    Friend Sub New(dataFolder As String)
      _Folder = Path.Combine(dataFolder, "ImporterGroups")
    End Sub

    Private Function GroupFile(reference As Integer) As String
      Return Path.Combine(_Folder, $"{reference}.json")
    End Function

    Private Function ReadAll() As List(Of ImporterGroup)
      If Not Directory.Exists(_Folder) Then Return New List(Of ImporterGroup)
      Return Directory.GetFiles(_Folder, "*.json").Select(Function(f) JsonConvert.DeserializeObject(Of ImporterGroup)(File.ReadAllText(f))).ToList()
    End Function

    Public Function GetNewImporterGroup() As ImporterGroup
      Return New ImporterGroup With {.Guid = Guid.NewGuid(), .IsEnabled = True}
    End Function

    Public Function ReadImporterGroupAsync(reference As Integer, includeSubscriptions As Boolean, silent As Boolean) As Task(Of ImporterGroup)
      Return Task.Run(
        Function() As ImporterGroup
          Try
            SyncLock _Lock
              If Not File.Exists(GroupFile(reference)) Then Return Nothing
              Dim group = JsonConvert.DeserializeObject(Of ImporterGroup)(File.ReadAllText(GroupFile(reference)))
              If Not includeSubscriptions Then group.NotificationSubscriptions = Nothing
              Return group
            End SyncLock
          Catch ex As Exception
            ReportError($"reading importer group {reference}", ex, silent)
            Return Nothing
          End Try
        End Function)
    End Function

    Public Function ReadImporterGroupInfosAsync(filter As Object) As Task(Of Result(Of List(Of ImporterGroupInfo)))
      Return Task.Run(
        Function()
          Try
            SyncLock _Lock
              Return New Result(Of List(Of ImporterGroupInfo))(ReadAll().Select(Function(g) New ImporterGroupInfo With {
                .Reference = g.Reference, .Guid = g.Guid, .Name = g.GroupName, .LastModifiedUtc = g.LastModifiedUtc}).ToList())
            End SyncLock
          Catch ex As Exception
            Return New Result(Of List(Of ImporterGroupInfo))("Reading the importer groups failed.", ex)
          End Try
        End Function)
    End Function

    ''' <summary>
    ''' Writes the group; a Reference of 0 stores it as a new group. Subscriptions left Nothing keep
    ''' the stored ones. Returns the group's reference.
    ''' </summary>
    Public Function WriteImporterGroupAsync(group As ImporterGroup, params As WriteImporterGroupParams) As Task(Of IntegerResult)
      Return Task.Run(
        Function()
          Try
            SyncLock _Lock
              Directory.CreateDirectory(_Folder)
              Dim all = ReadAll()
              If group.Reference = 0 Then
                ' A new group (a duplicate or a copy from another station) has imported nothing here
                ' yet, and a Guid already held by a stored group (a duplicate's) is replaced.
                group.Reference = If(all.Count = 0, 1, all.Max(Function(g) g.Reference) + 1)
                group.ImportedFiles.Clear()
                If all.Any(Function(g) g.Guid = group.Guid) Then group.Guid = Guid.NewGuid()
              End If
              If group.Guid = Guid.Empty Then group.Guid = Guid.NewGuid()
              If params Is Nothing OrElse Not params.PreserveLastModifiedDate Then group.LastModifiedUtc = Date.UtcNow
              Dim subscriptions = group.NotificationSubscriptions
              If subscriptions Is Nothing Then subscriptions = all.FirstOrDefault(Function(g) g.Reference = group.Reference)?.NotificationSubscriptions
              Dim stored = JsonConvert.DeserializeObject(Of ImporterGroup)(JsonConvert.SerializeObject(group))
              stored.NotificationSubscriptions = subscriptions
              File.WriteAllText(GroupFile(group.Reference), JsonConvert.SerializeObject(stored, Formatting.Indented))
              Return New IntegerResult(group.Reference)
            End SyncLock
          Catch ex As Exception
            Return New IntegerResult($"Writing the importer group '{group.GroupName}' failed.", ex)
          End Try
        End Function)
    End Function

    Public Function DeleteImporterGroupAsync(reference As Integer, silent As Boolean) As Task(Of Boolean)
      Return Task.Run(
        Function()
          Try
            SyncLock _Lock
              File.Delete(GroupFile(reference))
            End SyncLock
            Return True
          Catch ex As Exception
            ReportError($"deleting importer group {reference}", ex, silent)
            Return False
          End Try
        End Function)
    End Function

    ''' <summary>Writes the group's settings to an AutoImporter configuration (.aic) file.</summary>
    Public Function ExportImporterGroup(settings As GroupSettings, fileName As String, silent As Boolean) As Boolean
      Try
        File.WriteAllText(fileName, JsonConvert.SerializeObject(settings, Formatting.Indented))
        Return True
      Catch ex As Exception
        ReportError($"exporting the importer group to '{fileName}'", ex, silent)
        Return False
      End Try
    End Function

    ''' <summary>Stores a new group, named after the file, with the settings of an .aic file.</summary>
    Public Async Function ImportImporterGroupAsync(fileName As String, silent As Boolean) As Task(Of Result(Of ImporterGroup))
      Try
        Dim group = GetNewImporterGroup()
        group.GroupName = Path.GetFileNameWithoutExtension(fileName)
        group.Settings = JsonConvert.DeserializeObject(Of GroupSettings)(File.ReadAllText(fileName))
        Dim writeResult = Await WriteImporterGroupAsync(group, Nothing)
        If Not IsSuccess(writeResult) Then Return New Result(Of ImporterGroup)(writeResult.FailOrExceptionMessage(), writeResult.Exception)
        group.SetupLoggingViewModel()
        Return New Result(Of ImporterGroup)(group)
      Catch ex As Exception
        Return New Result(Of ImporterGroup)(ReportError($"importing the importer group from '{fileName}'", ex, silent), ex)
      End Try
    End Function

  End Class

End Namespace
