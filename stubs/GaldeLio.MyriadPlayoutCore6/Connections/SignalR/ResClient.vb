' Stand-in for GaldeLio.MyriadPlayoutCore6's SignalR client of the remote edit server (the server
' and its SignalR connection can't be had): it never connects, and every call answers with that
' failure.
Imports System.Threading
Imports GaldeLio.MyriadCore6
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace Connections.SignalR

  Partial Public Class ResClient

    Private Const NotConnected As String = "The remote edit server connection is a stand-in here: it can't connect."

    Public Class ApplicationVersionInfo
      Public ReadOnly Property InformationVersion As String = ""
      Public Function GetAssemblyVersion() As Version
        Return New Version(0, 0)
      End Function
    End Class

    Public Sub New(applicationType As ClientApplicationTypeEnum)
    End Sub

    Public Property AutoLogin As Boolean
    Public Property AuthenticationUsername As String
    Public Property AuthenticationPassword As String
    Public ReadOnly Property ResApplicationVersion As New ApplicationVersionInfo

    Public Function ConnectAsync(address As String, timeout As TimeSpan, token As CancellationToken, silentMode As Boolean) As Task(Of ObjectResult(Of ConnectResultEnum))
      Return Task.FromResult(New ObjectResult(Of ConnectResultEnum)(ConnectResultEnum.Failed) With {.FailMessage = NotConnected})
    End Function

    Public Function DisconnectAsync() As Task
      Return Task.CompletedTask
    End Function

    Private Shared Function Failed(Of T)() As Task(Of ObjectResult(Of T))
      Return Task.FromResult(New ObjectResult(Of T) With {.FailMessage = NotConnected})
    End Function

    Public Function GetCurrentMyriadUserAsync() As Task(Of ObjectResult(Of MyriadDatabaseCore6.MyriadUser))
      Return Failed(Of MyriadDatabaseCore6.MyriadUser)()
    End Function

    Public Function OpenDatabaseAsync() As Task(Of BooleanResult)
      Return Task.FromResult(New BooleanResult With {.FailMessage = NotConnected})
    End Function

    Public Function OpenStationAsync(stationId As Integer) As Task(Of BooleanResult)
      Return Task.FromResult(New BooleanResult With {.FailMessage = NotConnected})
    End Function

    Public Function ReadStationEnablerCodeInfoAsync(stationId As Integer) As Task(Of ObjectResult(Of StationEnablerCodeInfo))
      Return Failed(Of StationEnablerCodeInfo)()
    End Function

    Public Function ReadOcpOutputInfosAsync(stationId As Integer) As Task(Of ObjectResult(Of List(Of OCPOutputInfo)))
      Return Failed(Of List(Of OCPOutputInfo))()
    End Function

    Public Function ReadOCPOutputSettingsAsync(reference As Integer) As Task(Of ObjectResult(Of OcpOutputSettingsBase))
      Return Failed(Of OcpOutputSettingsBase)()
    End Function

    Public Function WriteOCPOutputSettingsAsync(stationId As Integer, outputType As OutputTypeEnum, settings As OcpOutputSettingsBase, params As WriteOcpOutputParams) As Task(Of IntegerResult)
      Return Task.FromResult(New IntegerResult With {.FailMessage = NotConnected})
    End Function

    Public Function ReadImporterGroupInfosAsync(filter As Object) As Task(Of ObjectResult(Of List(Of ImporterGroupInfo)))
      Return Failed(Of List(Of ImporterGroupInfo))()
    End Function

    Public Function ReadImporterGroupAsync(reference As Integer) As Task(Of ObjectResult(Of ImporterGroup))
      Return Failed(Of ImporterGroup)()
    End Function

    Public Function WriteImporterGroupAsync(group As ImporterGroup, params As WriteImporterGroupParams) As Task(Of IntegerResult)
      Return Task.FromResult(New IntegerResult With {.FailMessage = NotConnected})
    End Function

  End Class

End Namespace
