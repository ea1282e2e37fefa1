' Copies OCP output definitions between the local database and a remote station over a SignalR
' client, in either direction. It picks a remote connection, connects and logs in, checks the
' remote user's sync permission, opens the remote database and station, checks the server version,
' then reads both output lists. The two lists are compared by Reference and LastModifiedUtc into
' selectable items that a dialog shows, and only the items still selected afterwards are written
' to the other side. A progress window owned by the main window tracks each stage, and the Finally
' block disconnects the client and closes that window on every exit path.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Connections.Responses
Imports GaldeLio.MyriadCore6.Replication
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.OCP.Storage
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadDatabaseCore6.UI.Replication
Imports GaldeLio.MyriadPlayoutCore6.Connections.SignalR

Partial Class MainWindow
    Inherits Window
    Implements INotifyPropertyChanged

#Region "Replicate"

    ''' <summary>
    ''' Returns the number of outputs written on success and -1 if the user cancels the selection
    ''' dialog. It returns 0 with no message if no replication settings come back, and a FailMessage
    ''' for connection, permission, open, version or read failures; any exception is reported and
    ''' returned as a failure rather than thrown.
    ''' </summary>
    Private Async Function ReplicateOutputsWithRemoteStationAsync(localStationId As Integer, direction As ReplicationDirectionEnum) As Task(Of IntegerResult)

        ' Connects to the remote station, reads the list of Outputs from both, compares and selects.

        EnterMethod2(DebugMode.Error, "", "ReplicateOutputsWithRemoteStationAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadOCP6\MainWindow.xaml.vb", 1157)

        ' The token from this source is passed only to ConnectAsync, so cancelling it can only
        ' stop the connection attempt.
        Dim progress As ProgressClass = New ProgressClass(DatabaseResources.ConnectingToRemoteStationEllipsisText) With {.CancellationTokenSource = New CancellationTokenSource()}
        ' Don't get the CancellationToken - only need CancellationTokenSource at the moment

        Dim progressBarWindow As New ProgressBarWindow(progress)
        ' Owning the progress window by the main window keeps it above the main window while the
        ' work runs.
        progressBarWindow.Owner = Me
        progressBarWindow.Show()

        ' The client is created before the Try so that the Finally block can always disconnect it,
        ' whichever branch returns.
        Dim signalRClient As New ResClient(ClientApplicationTypeEnum.RealEyesObjectControlCollaborator)

        Try

            ' Local outputs are read through this reference, while later writes reach the same
            ' application database through its full path.
            Dim localDatabase = My.MyWpfExtension.Application.MyriadDatabase

            ' Establish the connection To the remote computer

            Dim remoteDatabaseSettings As RemoteDatabaseSettings = Await DbCoreUIShared.SelectRemoteDatabaseReplicationConnection(Me, localDatabase, SelectRemoteDatabaseWindow.SelectRemoteDatabaseParams.RemoteDatabaseDisplayModeEnum.PerformingOCPOutputsReplication)

            ' No settings means nothing was chosen or read; this path returns a zero count rather
            ' than a FailMessage.
            If remoteDatabaseSettings Is Nothing Then
                Append("Failed to read replication details from Database", DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(0)
            End If

            ' Profile-based connections are rejected because the code connects by computer address
            ' and port, taken from the settings just below.
            If remoteDatabaseSettings.ConnectByProfile Then
                Append("ConnectByProfile connections not supported", DebugMode.Error, DebugIndent.None)
                Return New IntegerResult With {.FailMessage = OCPResources.YouCanOnlyReplicateOcpOutputsViaConnectionToRESProfileBasedConnectionsAreNotSupportedText}
            End If

            Dim remoteComputerAddressAndPort = remoteDatabaseSettings.GetComputerAddressAndPort()

            ' The stored username and password are handed to the client so that it logs in on its
            ' own as part of ConnectAsync.
            signalRClient.AutoLogin = True
            signalRClient.AuthenticationUsername = remoteDatabaseSettings.Username
            signalRClient.AuthenticationPassword = remoteDatabaseSettings.Password

            Dim connectResult = Await signalRClient.ConnectAsync(remoteComputerAddressAndPort, TimeSpan.FromSeconds(30), progress.CancellationTokenSource.Token, False)
            ' Any result other than Success disconnects and builds a message from the address, the
            ' result's description and the underlying failure text.
            If connectResult.Result <> ConnectResultEnum.Success Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = String.Format(ReplicationResources.CouldNotConnectToRemoteAddressErrorText, remoteComputerAddressAndPort, connectResult.Result.EnumDescription, connectResult.FailOrExceptionMessage)
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult With {.FailMessage = failureMessage}
            End If

            progress.CurrentActionProgress = 5
            progress.CurrentActionCaption = GeneralResources.ConnectedLoggingInEllipsisText

            ' Check our permissions on the remote database

            Dim remoteUserResult As ObjectResult(Of MyriadUser) = Await signalRClient.GetCurrentMyriadUserAsync
            ' A null anywhere in the user, result or permissions chain stops the run; the failure
            ' text is used only when a result object came back.
            If remoteUserResult?.Result?.MyriadPermissions Is Nothing Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = String.Format(OCPResources.CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText, If(remoteUserResult IsNot Nothing, remoteUserResult.FailOrExceptionMessage, Nothing))
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult With {.FailMessage = failureMessage}
            End If

            ' CanSyncRead on the remote user is required for both directions, not only for
            ' downloads.
            If Not remoteUserResult.Result.MyriadPermissions.General.CanSyncRead Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = OCPResources.UserDoesNotHavePermissionToSynchroniseDataErrorText
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult With {.FailMessage = failureMessage}
            End If

            ' Open the remote database

            progress.CurrentActionProgress = 10
            progress.CurrentActionCaption = DatabaseResources.OpeningRemoteStationEllipsisText

            ' The remote database must be opened before the station can be opened on it.
            Dim remoteOpenResult As BooleanResult = Await signalRClient.OpenDatabaseAsync
            If Not IsSuccess(remoteOpenResult) Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = remoteOpenResult?.FailOrExceptionMessage
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(remoteOpenResult)
            End If

            ' The remote station is assumed to use the same id as the local station.
            Dim remoteStationId As Integer = localStationId

            progress.CurrentActionProgress = 15

            ' Opening the station has to succeed before its enabler info and outputs can be read.
            Dim remoteStationOpenResult As BooleanResult = Await signalRClient.OpenStationAsync(remoteStationId)
            If Not IsSuccess(remoteStationOpenResult) Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = remoteStationOpenResult?.FailOrExceptionMessage
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(remoteStationOpenResult)
            End If

            ' The enabler info is kept because its cloud-subscription flag later restricts uploads
            ' and feeds the telemetry.
            Dim remoteStationEnablerResult As ObjectResult(Of StationEnablerCodeInfo) = Await signalRClient.ReadStationEnablerCodeInfoAsync(remoteStationId)
            If If(remoteStationEnablerResult?.Result Is Nothing, True, False) Then
                Await signalRClient.DisconnectAsync()
                Dim failureMessage As String = remoteStationEnablerResult?.FailOrExceptionMessage
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(remoteStationEnablerResult)
            End If

            ' Unlike the earlier failures, this branch does not disconnect explicitly; the Finally
            ' block still does.
            If signalRClient.ResApplicationVersion.GetAssemblyVersion < New Version(6, 7, 25001) Then
                ' Required because the Input Replication message is not handled before RES v6.7.25001.1
                Dim failureMessage As String = String.Format(OCPResources.RESMustBeRunningV671OrHigherToEnableOCPReplicationErrorText, signalRClient.ResApplicationVersion.InformationVersion)
                Append(failureMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult With {.FailMessage = failureMessage}
            End If

            progress.CurrentActionProgress = 20
            progress.CurrentActionCaption = OCPResources.ReadingRemoteOCPStationOutputsEllipsisText

            Dim remoteOutputsResult As ObjectResult(Of List(Of OCPOutputInfo)) = Await signalRClient.ReadOcpOutputInfosAsync(remoteStationId)

            ' A non-empty fail message stops the run; a Nothing message compares as empty in
            ' Visual Basic, so the run goes on.
            If remoteOutputsResult?.FailOrExceptionMessage > "" Then
                Append(remoteOutputsResult?.FailOrExceptionMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(remoteOutputsResult)
            End If

            progress.CurrentActionProgress = 30
            progress.CurrentActionCaption = OCPResources.ReadingLocalOCPStationOutputsEllipsisText

            Dim localOutputsResult As ObjectResult(Of List(Of OCPOutputInfo)) = Await localDatabase.OcpStorage.ReadOutputInfosAsync(localStationId)

            ' The local list goes through the same fail-message check as the remote list.
            If localOutputsResult?.FailOrExceptionMessage > "" Then
                Append(localOutputsResult?.FailOrExceptionMessage, DebugMode.Error, DebugIndent.None)
                Return New IntegerResult(localOutputsResult)
            End If

            Dim itemList As New List(Of SelectableReplicableItem)

            ' Upload copies local outputs to the remote station; Download copies remote
            ' outputs to the local database. Items are matched by Reference, and FirstOrDefault
            ' takes the first one if a Reference repeats. Only items that are missing or newer at
            ' the source start selected.
            If direction <> ReplicationDirectionEnum.Download Then
                ' Upload: each local output starts as a new, selected item, which the timestamp
                ' comparison below replaces when the Reference already exists remotely.
                For Each localOutputInfo In localOutputsResult.Result
                    Dim remoteOutputInfo As OCPOutputInfo = remoteOutputsResult.Result.Where(Function(x) x.Reference = localOutputInfo.Reference).FirstOrDefault
                    Dim newReplicableItem As New SelectableReplicableItem(localOutputInfo, True, ReplicationModeEnum.NewItemAtOtherStation)
                    If remoteOutputInfo IsNot Nothing Then
                        ' Only a strictly newer local copy starts selected. For example, local
                        ' 10:05 against remote 10:00 gives NewerAtOtherStation, selected; equal
                        ' times give NoDifference, unselected.
                        Select Case localOutputInfo.LastModifiedUtc
                            Case Is > remoteOutputInfo.LastModifiedUtc
                                newReplicableItem = New SelectableReplicableItem(localOutputInfo, True, ReplicationModeEnum.NewerAtOtherStation)
                            Case Is < remoteOutputInfo.LastModifiedUtc
                                newReplicableItem = New SelectableReplicableItem(localOutputInfo, False, ReplicationModeEnum.OlderAtOtherStation)
                            Case Else
                                newReplicableItem = New SelectableReplicableItem(localOutputInfo, False, ReplicationModeEnum.NoDifference)
                        End Select
                    End If
                    ' The cloud check runs after the timestamp comparison, so it overrides
                    ' whatever mode was chosen above.
                    If remoteStationEnablerResult?.Result?.IsMyriadCloudSubscription Then
                        ' Live event media outputs are unselected and flagged, so they are skipped
                        ' with a warning if the user selects them again.
                        If localOutputInfo.OutputType = OutputTypeEnum.LiveEventMedia Then
                            newReplicableItem.IsSelected = False
                            newReplicableItem.ReplicationMode = ReplicationModeEnum.CannotBeReplicatedToAnOcpOutputCloudSite
                        End If
                    End If
                    itemList.Add(newReplicableItem)
                Next
            Else
                ' Download: the same comparison runs from the remote side, and no cloud
                ' restriction applies in this direction.
                For Each remoteOutputInfo In remoteOutputsResult.Result
                    Dim localOutputInfo As OCPOutputInfo = localOutputsResult.Result.Where(Function(x) x.Reference = remoteOutputInfo.Reference).FirstOrDefault
                    If localOutputInfo Is Nothing Then
                        itemList.Add(New SelectableReplicableItem(remoteOutputInfo, True, ReplicationModeEnum.NewItemAtOtherStation))
                    Else
                        Select Case remoteOutputInfo.LastModifiedUtc
                            Case Is > localOutputInfo.LastModifiedUtc
                                itemList.Add(New SelectableReplicableItem(remoteOutputInfo, True, ReplicationModeEnum.NewerAtOtherStation))
                            Case Is < localOutputInfo.LastModifiedUtc
                                itemList.Add(New SelectableReplicableItem(remoteOutputInfo, False, ReplicationModeEnum.OlderAtOtherStation))
                            Case Else
                                itemList.Add(New SelectableReplicableItem(remoteOutputInfo, False, ReplicationModeEnum.NoDifference))
                        End Select
                    End If
                Next
            End If

            ' The progress window is hidden while the selection dialog is open and shown again
            ' only if the user confirms.
            progressBarWindow.Visibility = Visibility.Collapsed

            ' The dialog gets the same item objects, so its selection changes show up in
            ' IsSelected when itemList is filtered after it closes.
            Dim replicationWindow As ReplicateItemsWindow = New ReplicateItemsWindow
            replicationWindow.Owner = Me
            replicationWindow.SourceItems = itemList
            replicationWindow.ReplicationDirection = direction

            ' Set the focus to the main window instead of returning to previous window.
            Me.Focus()

            Dim itemCount As Integer = 0
            ' ShowDialog returns a nullable Boolean; only True goes on, and False or Nothing count
            ' as cancelled.
            If replicationWindow.ShowDialog Then
                progressBarWindow.Visibility = Visibility.Visible

                ' Items keep the order the lists were built in, which sets the order of the
                ' writes.
                Dim selectedItems As List(Of SelectableReplicableItem) = itemList.Where(Function(replicableItem) replicableItem.IsSelected).ToList

                For Each selectableReplicableItem In selectedItems
                    ' Writing fills the upper half of the bar; with 4 items the steps are 50,
                    ' 62.5, 75 and 87.5, before the final 100.
                    progress.CurrentActionProgress = 50 + (selectedItems.IndexOf(selectableReplicableItem) / selectedItems.Count * 50)
                    progress.CurrentActionCaption = String.Format(OCPResources.WritingOCPOutputValueText, selectableReplicableItem.Item.Name)

                    If direction <> ReplicationDirectionEnum.Download Then

                        ' Write a local output to the remote station.

                        If selectableReplicableItem.ReplicationMode = ReplicationModeEnum.CannotBeReplicatedToAnOcpOutputCloudSite Then
                            ' Each restricted item gets its own warning box, with the three lines
                            ' separated by blank lines, and no write is attempted.
                            Dim line1 As String = String.Format(OCPResources.OutputCannotBeReplicatedInfo1Text, selectableReplicableItem.Item.Name, selectableReplicableItem.Item.Summary)
                            Dim line2 As String = OCPResources.OutputCannotBeReplicatedInfo2Text
                            Dim line3 As String = OCPResources.OutputCannotBeReplicatedInfo3Text
                            MessageBox.Show(String.Format("{1}{0}{0}{2}{0}{0}{3}", vbLf, line1, line2, line3), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Continue For
                        End If

                        ' The full settings are loaded from the local database by the item's
                        ' Reference; an item whose settings can't be read is skipped silently.
                        Dim ocpOutputSettings As OcpOutputSettingsBase = Await My.MyWpfExtension.Application.MyriadDatabase.OcpStorage.ReadOutputSettingsAsync(selectableReplicableItem.Item.Reference)

                        If ocpOutputSettings Is Nothing Then Continue For

                        Dim remoteOutput As OCPOutputInfo = remoteOutputsResult.Result.Where(Function(x) x.Reference = selectableReplicableItem.Item.Reference).FirstOrDefault

                        If remoteOutput IsNot Nothing Then
                            ' Because matching is by Reference, a match leaves DBReference equal
                            ' to that same Reference; with no remote match it is set to 0.
                            ocpOutputSettings.DBReference = remoteOutput.Reference
                        Else
                            ocpOutputSettings.DBReference = 0
                        End If

                        ' The source's timestamp and Guid travel with the write, so the copy at
                        ' the other side carries the same LastModifiedUtc that the comparison
                        ' uses.
                        Dim params As WriteOcpOutputParams = New WriteOcpOutputParams With {
                            .LastModifiedDateUtc = selectableReplicableItem.Item.LastModifiedUtc,
                            .Guid = selectableReplicableItem.Item.Guid
                        }

                        ' The output type is passed separately from the settings object that
                        ' carries it.
                        Dim result As IntegerResult = Await signalRClient.WriteOCPOutputSettingsAsync(remoteStationId, ocpOutputSettings.OutputType, ocpOutputSettings, params)
                        ' A failure message shows a warning and skips the item; a missing or
                        ' non-positive result is skipped silently, and only a positive result is
                        ' counted.
                        If result?.FailOrExceptionMessage > "" Then
                            MessageBox.Show(result.FailOrExceptionMessage, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Continue For
                        ElseIf result Is Nothing OrElse result.Result <= 0 Then
                            Continue For
                        Else
                            itemCount += 1
                        End If
                    Else

                        ' Write a remote output to the local database.

                        Dim ocpOutputSettings As OcpOutputSettingsBase = (Await signalRClient.ReadOCPOutputSettingsAsync(selectableReplicableItem.Item.Reference))?.Result

                        ' An item whose remote settings can't be read, or whose result is missing,
                        ' is skipped without a message.
                        If ocpOutputSettings Is Nothing Then Continue For

                        ' As with uploads, DBReference ends up equal to the item's Reference when
                        ' a local match exists, and 0 otherwise.
                        Dim localOutput As OCPOutputInfo = localOutputsResult.Result.Where(Function(x) x.Reference = selectableReplicableItem.Item.Reference).FirstOrDefault
                        If localOutput IsNot Nothing Then
                            ocpOutputSettings.DBReference = localOutput.Reference
                        Else
                            ocpOutputSettings.DBReference = 0
                        End If

                        Dim params As WriteOcpOutputParams = New WriteOcpOutputParams With {
                            .LastModifiedDateUtc = selectableReplicableItem.Item.LastModifiedUtc,
                            .Guid = selectableReplicableItem.Item.Guid
                        }

                        Dim result As Integer = Await My.MyWpfExtension.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(localStationId, ocpOutputSettings.OutputType, ocpOutputSettings, params)
                        ' Only a positive return from the local write counts toward the total.
                        If result > 0 Then itemCount += 1
                    End If
                Next
                ' A telemetry event records the direction, whether the remote site is a cloud
                ' subscription, and how many items were written.
                Dim props As Dictionary(Of String, String) = New Dictionary(Of String, String)
                Dim metrics As Dictionary(Of String, Double) = New Dictionary(Of String, Double)
                props("Direction") = direction.ToString
                ' Result can't be Nothing here, because a missing enabler result already returned
                ' earlier.
                props("RemoteIsCloudStation") = remoteStationEnablerResult.Result.IsMyriadCloudSubscription.ToString
                metrics("Count") = itemCount.ToString
                _WindowWatcher.TrackEvent("ReplicatedOutputs", props, metrics)

                ' The bar is set to 100 before SetFinished, since the last loop step stops short
                ' of it.
                progress.CurrentActionProgress = 100
                progress.SetFinished()
            Else
                itemCount = -1   ' Use -1 to indicate "cancelled"
            End If

            ' The count includes only items whose write reported success, so it can be below the
            ' number selected.
            Return New IntegerResult(itemCount)

        Catch ex As Exception
            ' Any exception, including one from reading the lists or writing, is reported and
            ' turned into a failed result.
            Dim failureMessage As String = ReportError(DatabaseResources.CommunicatingWithTheRemoteStationErrorText, ex, True, False)
            Return New IntegerResult(failureMessage, ex)
        Finally
            Try
                ' The disconnect runs on every exit, including paths that already disconnected; it
                ' is not awaited, and its errors are ignored so that the progress window still
                ' closes.
                signalRClient?.DisconnectAsync()
            Catch ex As Exception
            End Try
            Try
                ' Closing here covers early returns that happen while the progress window is still
                ' shown.
                progressBarWindow.Close()
            Catch ex As Exception
            End Try
            ' This pairs with the EnterMethod2 call at the top, so the Finally block logs the exit
            ' on every path.
            ExitMethod2(DebugMode.Error, "", "ReplicateOutputsWithRemoteStationAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadOCP6\MainWindow.xaml.vb", 1494)
        End Try

    End Function

#End Region

End Class
