' The partial MainWindow handles two menu actions: a user-requested update check, and adding a
' broadcast station to the OCP engine. Adding a station runs a fixed sequence. The user picks one
' station not already in the engine, the code confirms the station allows OCP, then reads and
' writes its OCP settings and records it in the saved profile. It then optionally creates or
' re-points the station's OCP connection in Myriad Playout before handing the station to
' OcpEngine. Each failure before the playout step exits silently, and nothing after it runs.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6.UI.Dialogs
Imports GaldeLio.Directory6
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.Mix
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadDatabaseCore6.Plugs
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadOCP6.OCP

Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Navigation

#End Region

Partial Class MainWindow
    Inherits Window
    Implements INotifyPropertyChanged

#Region "Auto Update"

  ''' <summary>
  ''' As an Async Sub this returns to its caller at the first Await, so no caller can observe an
  ''' exception from the update check.
  ''' </summary>
  Private Async Sub CheckForUpdatesAsync()
    With _WindowWatcher
      .TrackEvent("CheckForUpdates")

      Dim updateInfo = Await My.Application.SparkleHandler.CheckForUpdatesAtUserRequest(False)
    End With
  End Sub

#End Region

#Region "Add OCP Station Helper"

  Private Async Sub AddStationMenuItem_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
    Handles AddStationMenuItem.Click
    Dim sswp = New SelectStationWindow.SelectStationParams With {.ShowOnAirInformation = True}
    ' Stations already loaded in the engine are hidden, so this dialog cannot add the same station
    ' twice.
    sswp.HideStationIds = OcpEngine.OCPStations.Select(Function(m) m.StationId).ToList

    ' A Nothing result ends the click with no message.
    Dim stations = My.Application.MyriadDatabase.ReadStationInfos(Nothing, True, False)
    If stations Is Nothing Then Exit Sub
    ' Only Broadcast and OutsourceBroadcast stations are offered; other station types are dropped
    ' before the dialog sees the list.
    stations = stations.Where(Function(s) s.StationType = StationInfo.StationTypeEnum.Broadcast OrElse
                                          s.StationType = StationInfo.StationTypeEnum.OutsourceBroadcast).ToList
    sswp.OverrideStationsList = stations

    Dim selectStationsWindow = New SelectStationWindow(My.Application.MyriadDatabase,
                                                       StationInfo.StationTypeEnum.Broadcast,
                                                       sswp) With {.Owner = Me}
    If selectStationsWindow.ShowDialog Then
      ' Only the first selected entry is used, even if several are marked.
      Dim sii = selectStationsWindow.Stations.Where(Function(s) s.Selected).FirstOrDefault
      If sii Is Nothing Then Exit Sub

      ' The warning text is formatted with the station's display text and a vbLf line break.
      If Not Await OCPFN.StationAllowsOcpAsync(My.Application.MyriadDatabase, sii.Model.StationId, False) Then
        MessageBox.Show(String.Format(My.Resources.OCPResources.StationHasNoAnOCPStationEnablerCodeErrorText, sii.Model.ToString, vbLf), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
        Exit Sub
      End If
      Dim ocpStation = Await OCPFN.ReadOcpStationAsync(My.Application.MyriadDatabase, sii.Model.StationId, My.Application.ForceStandardMode, False)
      If ocpStation Is Nothing Then Exit Sub
      ' The settings are written before the profile is touched, so a failed write leaves the
      ' profile unchanged.
      If Not Await My.Application.MyriadDatabase.OcpStorage.WriteStationSettingsAsync(ocpStation.StationId, ocpStation.Settings, False) Then Exit Sub
      ocpStation.SetupLoggingViewModel()
      ' The station must be in the in-memory list before SaveProfile persists it.
      My.Application.OcpSettings.Stations.Add(sii.Model)
      If Not My.Application.OcpSettings.SaveProfile() Then Exit Sub

      ' Any exception while setting up the playout link is caught and reported here, so the
      ' station is still added to the engine below.
      Try
        ' The station settings are refreshed first so the connections read next reflect the
        ' database.
        My.Application.MyriadDatabase.RefreshStationSettings(ocpStation.StationId, True)
        Dim stationSettings = My.Application.MyriadDatabase.GetStationSettings(ocpStation.StationId, True)
        If stationSettings IsNot Nothing Then
          With stationSettings
            ' Only this machine's IPv4 addresses are kept; they are used solely for the address of
            ' a new connection.
            Dim ips = Net.Dns.GetHostEntry(Net.Dns.GetHostName()).AddressList.
                  Where(Function(i) i.AddressFamily = Net.Sockets.AddressFamily.InterNetwork).Select(Function(i) i.ToString).ToArray
            Dim connection = stationSettings.Connections.Where(Function(c) TypeOf c Is MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings).Select(Function(c) CType(c, MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings))
            If connection.Any Then
              For Each ocpConnection As MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings In connection
                ' A connection that is already enabled with the same reference (compared ignoring
                ' case, so "A" matches "a") is left alone without a prompt; every other OCP
                ' connection prompts separately, defaulting to Yes.
                If Not (ocpConnection.IsEnabled AndAlso ocpConnection.StationReference.Equals(ocpStation.Settings.StationReference, StringComparison.InvariantCultureIgnoreCase)) AndAlso
                  (MessageBox.Show(String.Format(My.Resources.OCPResources.AlreadyAnOCPConnectionConfiguredErrorText, vbLf), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes) Then
                  ocpConnection.IsEnabled = True
                  ocpConnection.StationReference = ocpStation.Settings.StationReference
                  ' The whole connection list is written back, not just the edited entry.
                  Dim updateResult = Await DbCoreShared.WriteStationConnectionsAsync(My.Application.MyriadDatabase, stationSettings.SettingsStationId, .Connections)
                  ' A Nothing result makes the condition false, so no confirmation is shown.
                  If updateResult?.Result Then
                    MessageBox.Show(My.Resources.OCPResources.ConnectionUpdatedReopenStationOnMyriadPlayoutComputerText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                  End If
                End If
              Next
            Else
              If MessageBox.Show(My.Resources.OCPResources.AddConnectionToPlayoutPromptText, GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                ' The address is the single IPv4 address when exactly one exists; with none or
                ' several, such as two adapters, the host name is used instead.
                Dim newOcpSettings As New MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings With
                  {.IsEnabled = True, .SendNowPlayingInformation = True, .StationId = ocpStation.StationId,
                  .StationReference = ocpStation.Settings.StationReference,
                  .ComputerAddress = If(ips.Count = 1, ips.First, Net.Dns.GetHostName)}
                ' The number is one above the highest existing number of the same exact type, with
                ' FirstOrDefault giving 0 when there is none. In this branch no OCP connection
                ' exists, so the number comes out as 1.
                newOcpSettings.ConnectionNumber = stationSettings.Connections.Where(Function(c) c.GetType Is newOcpSettings.GetType).
                  OrderByDescending(Function(c) c.ConnectionNumber).Select(Function(c) c.ConnectionNumber).FirstOrDefault + 1
                .Connections.Add(newOcpSettings)
                Dim addResult = Await DbCoreShared.WriteStationConnectionsAsync(My.Application.MyriadDatabase, stationSettings.SettingsStationId, .Connections)
                If addResult?.Result Then
                  MessageBox.Show(My.Resources.OCPResources.ConnectionAddedReOpenStationRequiredText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                End If
              End If
            End If
          End With
        End If
      Catch ex As Exception
        DebugCode.ReportError("Setting up the station's OCP connection in Myriad Playout", ex, False)
      End Try

      ' This is reached whenever the profile was saved, whatever happened with the playout
      ' connection.
      Await OcpEngine.AddStationAsync(My.Application.MyriadDatabase, ocpStation)
    End If
  End Sub

#End Region

  End Class
