Imports System.Collections.ObjectModel
Imports GaldeLio.MyriadDatabaseCore6
Imports OcpConnection = GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections.OcpSettings
Imports GaldeLio.MyriadOCP6.OCP

''' <summary>
''' Runs OCP: one started OCPStation per station of the profile. Each station's playout feed
''' listens at FeedBasePort + the number of the station's OCP connection in the playout settings.
''' </summary>
Public Class OcpEngine

    Public Const FeedBasePort As Integer = 9180

    Public ReadOnly Property OCPStations As New ObservableCollection(Of OCPStation)

    ''' <summary>Reads and starts the stations of the profile; stations that can't be read or have no OCP licence are left out.</summary>
    Public Async Function StartAsync(database As MyriadDatabase, stations As IEnumerable(Of StationInfo), forceStandardMode As Boolean, silentMode As Boolean) As Task
        For Each info In stations
            ' A station runs only when its enabler code allows OCP, as Add Station asks.
            If Not Await OCPFN.StationAllowsOcpAsync(database, info.StationId, silentMode) Then
                DebugCode.Append($"Station {info} not started: it has no OCP station enabler code.")
                Continue For
            End If
            Dim station = Await OCPFN.ReadOcpStationAsync(database, info.StationId, forceStandardMode, silentMode)
            If station IsNot Nothing Then Await AddStationAsync(database, station)
        Next
    End Function

    Public Async Function AddStationAsync(database As MyriadDatabase, station As OCPStation) As Task
        Dim port = Await Task.Run(Function()
                                      Dim connection = database.GetStationSettings(station.StationId, True)?.Connections.OfType(Of OcpConnection).
                                          FirstOrDefault(Function(c) c.IsEnabled AndAlso c.SendNowPlayingInformation AndAlso
                                                             String.Equals(c.StationReference, station.Settings.StationReference, StringComparison.InvariantCultureIgnoreCase))
                                      Return If(connection Is Nothing, 0, FeedBasePort + connection.ConnectionNumber)
                                  End Function)
        Try
            station.Start(port)
        Catch ex As Exception
            DebugCode.ReportError($"Listening for station {station.StationId}'s playout on port {port}", ex, True)
            station.Start(0)
        End Try
        OCPStations.Add(station)
    End Function

    Public Sub RemoveStation(station As OCPStation)
        station.Stop()
        OCPStations.Remove(station)
    End Sub

    Public Sub [Stop]()
        For Each station In OCPStations
            station.Stop()
        Next
    End Sub

End Class
