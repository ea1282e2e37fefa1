' Handles the context-menu command that pulls a station's outputs down from a remote system and
' tells the user the outcome. The click handler reads the station from the menu item's data
' context, passes its id to ReplicateOutputsWithRemoteStationAsync in download direction, and then
' shows either the failure text or the count of outputs downloaded.
Imports System.Net.Mime.MediaTypeNames
Imports System.Printing
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows
Imports System.Windows.Interop
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.UI
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.DatabaseObjects
Imports GaldeLio.MyriadDatabaseCore6.DatabaseObjects.Cart
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadMediaEngineCore6.UI
Imports GaldeLio.MyriadOCP6.CustomSounds
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.OCPStationMixerTemplate
Imports GaldeLio.MyriadOCP6.OCPStationOutput
Imports GaldeLio.MyriadOCP6.OCPStationPlaylist
Imports GaldeLio.MyriadOCP6.OCPStationSource
Imports GaldeLio.MyriadOCP6.OCPStationTemplate
Imports GaldeLio.MyriadOCP6.SecureDatabase
Imports GaldeLio.MyriadOCP6.ServerDevice
Imports GaldeLio.MyriadOCP6.Servers
Imports GaldeLio.MyriadOCP6.ServerStation
Imports GaldeLio.MyriadPlayoutCore6
Imports GaldeLio.MyriadPlayoutCore6.UI
Imports GaldeLio.Multimedia6
Imports GaldeLio.Multimedia6.DIRECTSHOWLib
Imports GongSolutions.Wpf.DragDrop
Imports NetSparkle
Imports NetSparkle.Models
Imports NetSparkle.Utilities
Imports NetSparkle.UI
Imports NetSparkle.UI.WPF
Imports Prism.Events
Imports Prism.Ioc
Imports Prism.Regions
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Navigation

Partial Class MainWindow
    Inherits System.Windows.Window

#Region " Remote Output Replication "

    Private Async Sub DownloadOutputsFromRemoteStationMenuItem_Click(sender As Object, e As RadRoutedEventArgs)
        ' Yielding first lets the click handler return to WPF before the replication work
        ' continues on the current synchronization context.
        Await Task.Yield()

        Dim menuItem As RadMenuItem = DirectCast(sender, RadMenuItem)

        ' Menu items bound to anything other than an OCPStation do nothing.
        If TypeOf menuItem.DataContext Is OCPStation Then
            Dim ocpStation As OCPStation = DirectCast(menuItem.DataContext, OCPStation)

            Dim result As IntegerResult = Await ReplicateOutputsWithRemoteStationAsync(ocpStation.StationId, ReplicationDirectionEnum.Download)

            ' A non-empty message always compares greater than "", so any failure or exception
            ' text wins. A Nothing result makes this comparison false and falls through to the
            ' Nothing check below.
            If result?.FailOrExceptionMessage() > "" Then
                MessageBox.Show(result.FailOrExceptionMessage(), GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Else
                If result IsNot Nothing Then
                    ' A negative count gets no message, while zero still reports. For example,
                    ' Result = 3 formats 3 into the resource text.
                    If result.Result >= 0 Then
                        MessageBox.Show(String.Format(Global.GaldeLio.MyriadOCP6.My.Resources.OCPResources.ValueOutputsDownloadedFromRemoteSystemText, result.Result), GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            End If
        End If

    End Sub

#End Region

End Class
