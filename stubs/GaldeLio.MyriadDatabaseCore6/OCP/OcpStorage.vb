' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP storage (the Myriad SQL database can't be had):
' output settings and station settings are kept as JSON files under <data folder>\OCP, so what one
' call writes a later call reads. Output references are numbered from 1 in the order written.
Imports System.IO
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.Common6
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace OCP

  Public Class OcpStorage

    Private Shared ReadOnly _Lock As New Object
    Private Shared ReadOnly _Json As New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Auto, .Formatting = Formatting.Indented}

    Private Class OutputRecord
      Public Info As OCPOutputInfo
      Public Settings As OcpOutputSettingsBase
    End Class

    Public Sub New(folder As String)
      Me.Folder = folder
    End Sub

    Public ReadOnly Property Folder As String

    Private ReadOnly Property OutputsFolder As String
      Get
        Return Path.Combine(Folder, "outputs")
      End Get
    End Property

    Private Function OutputFile(reference As Integer) As String
      Return Path.Combine(OutputsFolder, reference & ".json")
    End Function

    Private Function StationFile(stationId As Integer) As String
      Return Path.Combine(Folder, "stations", stationId & ".json")
    End Function

    Private Shared Sub WriteJson(file As String, value As Object)
      Directory.CreateDirectory(Path.GetDirectoryName(file))
      IO.File.WriteAllText(file, JsonConvert.SerializeObject(value, _Json))
    End Sub

    Private Shared Function ReadJson(Of T)(file As String) As T
      If Not IO.File.Exists(file) Then Return Nothing
      Return JsonConvert.DeserializeObject(Of T)(IO.File.ReadAllText(file), _Json)
    End Function

    Private Function ReadRecords() As List(Of OutputRecord)
      If Not Directory.Exists(OutputsFolder) Then Return New List(Of OutputRecord)
      Return Directory.GetFiles(OutputsFolder, "*.json").Select(Function(f) ReadJson(Of OutputRecord)(f)).Where(Function(r) r?.Info IsNot Nothing).ToList
    End Function

    ''' <summary>Writes the settings (a new record when settings.DBReference is 0) and returns the reference.</summary>
    Public Function WriteOutputSettingsAsync(stationId As Integer, outputType As OutputTypeEnum, settings As OcpOutputSettingsBase, params As WriteOcpOutputParams) As Task(Of Integer)
      Return Task.Run(Function()
                        SyncLock _Lock
                          Dim reference = settings.DBReference
                          Dim info As OCPOutputInfo = If(reference > 0, ReadJson(Of OutputRecord)(OutputFile(reference))?.Info, Nothing)
                          If info Is Nothing Then
                            If reference <= 0 Then reference = ReadRecords().Select(Function(r) r.Info.Reference).DefaultIfEmpty(0).Max + 1
                            info = New OCPOutputInfo With {.Reference = reference, .Guid = If(params?.Guid, Guid.NewGuid)}
                          End If
                          settings.DBReference = reference
                          info.StationId = stationId
                          info.OutputType = outputType
                          info.Name = settings.Name
                          info.Summary = settings.SimpleTextFormat
                          info.LastModifiedUtc = If(params?.LastModifiedDateUtc, Date.UtcNow)
                          WriteJson(OutputFile(reference), New OutputRecord With {.Info = info, .Settings = settings})
                          Return reference
                        End SyncLock
                      End Function)
    End Function

    ''' <summary>The settings of one output, or Nothing when there is no such output.</summary>
    Public Function ReadOutputSettingsAsync(reference As Integer) As Task(Of OcpOutputSettingsBase)
      Return Task.Run(Function()
                        SyncLock _Lock
                          Dim record = ReadJson(Of OutputRecord)(OutputFile(reference))
                          If record?.Settings IsNot Nothing Then record.Settings.DBReference = reference
                          Return record?.Settings
                        End SyncLock
                      End Function)
    End Function

    Public Function ReadOutputInfosAsync(stationId As Integer) As Task(Of ObjectResult(Of List(Of OCPOutputInfo)))
      Return Task.Run(Function()
                        Try
                          SyncLock _Lock
                            Return New ObjectResult(Of List(Of OCPOutputInfo))(ReadRecords().Select(Function(r) r.Info).Where(Function(i) i.StationId = stationId).OrderBy(Function(i) i.Reference).ToList)
                          End SyncLock
                        Catch ex As Exception
                          Return New ObjectResult(Of List(Of OCPOutputInfo)) With {.Exception = ex}
                        End Try
                      End Function)
    End Function

    Public Function DeleteOutputAsync(reference As Integer) As Task
      Return Task.Run(Sub()
                        SyncLock _Lock
                          IO.File.Delete(OutputFile(reference))
                        End SyncLock
                      End Sub)
    End Function

    Public Function WriteStationSettingsAsync(stationId As Integer, settings As OCPStationSettings, silentMode As Boolean) As Task(Of Boolean)
      Return Task.Run(Function()
                        Try
                          SyncLock _Lock
                            WriteJson(StationFile(stationId), settings)
                          End SyncLock
                          Return True
                        Catch ex As Exception
                          ReportError("Writing the OCP station settings", ex, silentMode, False)
                          Return False
                        End Try
                      End Function)
    End Function

    ''' <summary>The station's OCP settings, or Nothing when none were written.</summary>
    Public Function ReadStationSettingsAsync(stationId As Integer) As Task(Of OCPStationSettings)
      Return Task.Run(Function()
                        SyncLock _Lock
                          Return ReadJson(Of OCPStationSettings)(StationFile(stationId))
                        End SyncLock
                      End Function)
    End Function

  End Class

End Namespace
