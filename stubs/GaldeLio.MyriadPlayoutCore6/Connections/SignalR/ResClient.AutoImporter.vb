' Stand-in for the Myriad playout core's SignalR client of a remote Remote Edit Server: no remote
' station can be reached from here, so it never connects and every call answers "not connected".
Imports System.Threading
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Connections.Responses
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage

Namespace Connections.SignalR

  Partial Public Class ResClient

    Private Const NOT_CONNECTED As String = "Remote stations can't be reached in this build."

    Public Property ClientApplicationType As ClientApplicationTypeEnum
    Public Property AutoLogin As Boolean
    Public Property AuthenticationUsername As String
    Public Property AuthenticationPassword As String
    Public ReadOnly Property ResApplicationVersion As New ResApplicationVersionInfo

    Public Class ResApplicationVersionInfo
      Public ReadOnly Property GetAssemblyVersion As New Version(0, 0)
      Public ReadOnly Property InformationVersion As String = "unknown"
    End Class

    Public Sub New(clientApplicationType As ClientApplicationTypeEnum)
      Me.ClientApplicationType = clientApplicationType
    End Sub

    Public Function ConnectAsync(address As String, timeout As TimeSpan, token As CancellationToken, silent As Boolean) As Task(Of ConnectResult)
      Return Task.FromResult(New ConnectResult(ConnectResultEnum.Failed, NOT_CONNECTED))
    End Function

    Public Function DisconnectAsync() As Task
      Return Task.CompletedTask
    End Function

    Public Function GetCurrentMyriadUserAsync() As Task(Of Result(Of Object))
      Return Task.FromResult(New Result(Of Object)(NOT_CONNECTED, Nothing))
    End Function

    Public Function OpenDatabaseAsync() As Task(Of IntegerResult)
      Return Task.FromResult(New IntegerResult(NOT_CONNECTED, Nothing))
    End Function

    Public Function OpenStationAsync(stationId As Integer) As Task(Of IntegerResult)
      Return Task.FromResult(New IntegerResult(NOT_CONNECTED, Nothing))
    End Function

    Public Function ReadStationEnablerCodeInfoAsync(stationId As Integer) As Task(Of Result(Of Object))
      Return Task.FromResult(New Result(Of Object)(NOT_CONNECTED, Nothing))
    End Function

    Public Function ReadImporterGroupInfosAsync(filter As Object) As Task(Of Result(Of List(Of ImporterGroupInfo)))
      Return Task.FromResult(New Result(Of List(Of ImporterGroupInfo))(NOT_CONNECTED, Nothing))
    End Function

    Public Function ReadImporterGroupAsync(reference As Integer) As Task(Of Result(Of ImporterGroup))
      Return Task.FromResult(New Result(Of ImporterGroup)(NOT_CONNECTED, Nothing))
    End Function

    Public Function WriteImporterGroupAsync(group As ImporterGroup, params As WriteImporterGroupParams) As Task(Of IntegerResult)
      Return Task.FromResult(New IntegerResult(NOT_CONNECTED, Nothing))
    End Function

  End Class

End Namespace
