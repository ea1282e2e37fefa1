' Handles the main window's editing commands: removing and editing outputs, editing a station's
' settings, and editing the application settings, plus shutdown once the window closes. Each
' editor works on a fresh copy read from the database or the current profile and shows a modal
' dialog owned by this window. Changes reach the live objects only when the dialog returns True.
' For stations, the changes are also applied only after the database write succeeds. Output edits
' and removals report failures through ReportError.
Imports System.Threading
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.Common6.PlayoutChoice
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadOCP6.Outputs
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadPlayoutCore6
Imports GaldeLio.MyriadPlayoutCore6.PlayoutEngineDataTypes
Imports GaldeLio.MyriadDatabaseCore6.TokenString
Imports GaldeLio.MyriadPlayout6
Imports GaldeLio.MyriadPlayout6.Tools
Imports HelperWpf

Partial Class MainWindow
    Inherits Window

    Private Async Sub MainWindow_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed

        'ensure icon is removed from the system tray
        SystemTrayIcon?.Dispose()

        ' Shutdown is awaited only after the tray icon has been disposed, so the icon is gone
        ' before the application starts to exit.
        Await My.Application.ShutdownApplicationAsync(Application.ExitCodesEnum.Ok, False)

    End Sub

#Region "Outputs"

    Private Async Sub RemoveOutputAsync(output As OcpOutputBase)

        ' A Nothing output is ignored. The prompt is formatted with the output's type reference,
        ' its destination text and a line feed as its three arguments.
        If output IsNot Nothing Then
            If topMostMessageBox.Show(String.Format(OCPResources.RemoveThisOutputPromptText, output.Settings.OutputTypeReference, output.DestinationText, vbLf), GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Try
                    ' The database row is deleted first. If that throws, RemoveOutput is skipped,
                    ' so the station keeps showing the output and the error is reported.
                    Await My.Application.MyriadDatabase.OcpStorage.DeleteOutputAsync(output.Reference)
                    output.Station.RemoveOutput(output)
                Catch ex As Exception
                    ReportError(OCPResources.DeletingTheOutputErrorText, ex, False)
                End Try
            End If
        End If

    End Sub

    'control double click on output item from tree control
    Private Async Sub EditOutputAsync(output As OcpOutputBase)

        Dim destination As OcpOutputBase
        Dim settings As OcpOutputSettingsViewModelBase
        Dim outputSettingsWindow As Window

        ' A Nothing output does nothing. Any failure in the read, the casts or the dialog falls
        ' through to the single Catch below.
        If output Is Nothing Then Exit Sub
        Try

            Using New Common6.WaitCursor
                ' Edits go to this fresh copy read from the database, not to output. The settings are
                ' copied back onto output only when the dialog is accepted.
                destination = Await ReadOutputAsync(output.Reference, My.Application.MyriadDatabase)
            End Using

            ' always need to restore the station object
            destination.Station = output.Station

            ' Each output type pairs a view model built on destination with its own settings
            ' window. An unlisted type leaves the method before any window is shown and before
            ' StartupOutput runs.
            Select Case output.OutputType

                Case OutputTypeEnum.Http
                    settings = New HttpOutputSettingsViewModel(CType(destination, HttpOutput))
                    outputSettingsWindow = New HttpOutputSettingsWindow(CType(settings, HttpOutputSettingsViewModel))

                Case OutputTypeEnum.IpSerial
                    settings = New IpSerialOutputSettingsViewModel(CType(destination, IpSerialOutput))
                    outputSettingsWindow = New IpSerialOutputSettingsWindow(CType(settings, IpSerialOutputSettingsViewModel))

                Case OutputTypeEnum.DAB
                    settings = New DABOutputSettingsViewModel(CType(destination, DABOutput))
                    outputSettingsWindow = New DABOutputSettingsWindow(CType(settings, DABOutputSettingsViewModel))

                Case OutputTypeEnum.ArqivaDAB
                    settings = New ArqivaDABOutputSettingsViewModel(CType(destination, ArqivaDABOutput))
                    outputSettingsWindow = New ArqivaDABOutputSettingsWindow(CType(settings, ArqivaDABOutputSettingsViewModel))

                Case OutputTypeEnum.DABify
                    settings = New DABifyOutputSettingsViewModel(CType(destination, DABifyOutput))
                    outputSettingsWindow = New DABifyOutputSettingsWindow(CType(settings, DABifyOutputSettingsViewModel))

                Case OutputTypeEnum.FileFtp
                    settings = New FileFtpOutputSettingsViewModel(CType(destination, FileFtpOutput))
                    outputSettingsWindow = New FileFtpOutputSettingsWindow(CType(settings, FileFtpOutputSettingsViewModel))

                Case OutputTypeEnum.GaldeLio
                    settings = New GaldeLioOutputSettingsViewModel(CType(destination, GaldeLioOutput))
                    outputSettingsWindow = New GaldeLioOutputSettingsWindow(CType(settings, GaldeLioOutputSettingsViewModel))

                Case Else
                    Exit Sub

            End Select

            ' Owning the dialog keeps it above this window and modal to it.
            outputSettingsWindow.Owner = Me

            Using vw As New Common6.WaitCursor
                ' The half-second pause runs on a pool thread, so the UI thread stays responsive
                ' while the wait cursor is shown before the dialog opens.
                Await System.Threading.Tasks.Task.Run(
                    Sub()
                        Thread.Sleep(500)
                    End Sub)
            End Using

            ' ShowDialog returns a nullable Boolean, and both False and Nothing count as not
            ' accepted. StartupOutput below still runs when the dialog is cancelled, restarting
            ' the output with its existing settings.
            If outputSettingsWindow.ShowDialog Then

                ' Only the Settings object is copied from the view model's Model onto the live
                ' output. Other state on the live output, such as its Station, stays as it was.
                Select Case output.OutputType
                    Case OutputTypeEnum.Http
                        CType(output, HttpOutput).Settings = CType(settings, HttpOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.IpSerial
                        CType(output, IpSerialOutput).Settings = CType(settings, IpSerialOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.DAB
                        CType(output, DABOutput).Settings = CType(settings, DABOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.ArqivaDAB
                        CType(output, ArqivaDABOutput).Settings = CType(settings, ArqivaDABOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.DABify
                        CType(output, DABifyOutput).Settings = CType(settings, DABifyOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.FileFtp
                        CType(output, FileFtpOutput).Settings = CType(settings, FileFtpOutputSettingsViewModel).Model.Settings
                    Case OutputTypeEnum.GaldeLio
                        CType(output, GaldeLioOutput).Settings = CType(settings, GaldeLioOutputSettingsViewModel).Model.Settings
                    Case Else
                        Exit Sub
                End Select
            End If

            ' Output settings may have changed, apply to output
            output.StartupOutput()

        Catch ex As Exception
            ' The same message is used whether the failure came from reading the output, building
            ' the dialog or restarting the output.
            ReportError(OCPResources.ReadingTheOutputSettingsErrorText, ex, False)
        End Try

    End Sub

#End Region

#Region "Stations"

    'reads the selected station from the DB and opens a station window with that data
    Private Async Sub ExecuteEditStation(item As OCPStation)

        ' A Nothing station is ignored.
        If item IsNot Nothing Then

            Dim modelFromDatabase As OCPStation

            ' The station is re-read by id, so the dialog shows what is stored rather than the
            ' live object. A Nothing result means no stored station matched, and the method stops
            ' after the warning.
            modelFromDatabase = Await ReadOcpStationAsync(My.Application.MyriadDatabase, item.StationId, My.Application.ForceStandardMode, False)

            If modelFromDatabase Is Nothing Then
                topMostMessageBox.Show(OCPResources.StationNotFoundErrorText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If

            ' ensure runtime info copied accross
            modelFromDatabase.Logging = item.Logging

            ' The dialog edits modelFromDatabase only. The live item is untouched until the
            ' database write below reports success.
            Dim StationSettingsWindow As OCPStationSettingsWindow
            StationSettingsWindow = New OCPStationSettingsWindow(modelFromDatabase, My.Application.MyriadDatabase)
            StationSettingsWindow.Owner = Me

            If StationSettingsWindow.ShowDialog Then

                Dim TravelClearFlagRequired As Boolean

                ' If the write returns False, the live station keeps its old settings and no
                ' message is shown.
                If Await My.Application.MyriadDatabase.OcpStorage.WriteStationSettingsAsync(modelFromDatabase.StationId, modelFromDatabase.Settings, False) Then

                    ' This must be evaluated before item.Settings is replaced, because it compares
                    ' old with new. For example, if the old setting was True, the new setting is
                    ' False and the flag is currently active, then the flag is cleared. If the
                    ' flag is not active, nothing needs clearing.
                    If item.Settings.TurnOnTravelFlag AndAlso Not modelFromDatabase.Settings.TurnOnTravelFlag AndAlso item.TravelFlagIsActive Then
                        TravelClearFlagRequired = True
                    End If
                    item.Settings = modelFromDatabase.Settings
                    ' The clear runs after the new settings are in place, so it acts under
                    ' settings that no longer turn the flag on.
                    If TravelClearFlagRequired Then item.TravelClearFlag()

                End If

            End If

        End If

    End Sub

#End Region
#Region "OCPSettings"

    ''' <summary>
    ''' Three separate settings objects are loaded fresh from the current profile, so cancelling the
    ''' dialog leaves the application's live settings as they were.
    ''' </summary>
    Private Async Sub ExecuteOcpSettingsAsync()

        Dim SharedSettings As GaldeLio.MyriadDatabaseCore6.SharedSettings
        Dim newOcpSettings As OcpSettings
        Dim toolsSettings As GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings

        SharedSettings = New GaldeLio.MyriadDatabaseCore6.SharedSettings
        SharedSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False, GaldeLio.MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.All)

        newOcpSettings = New OcpSettings
        Await newOcpSettings.LoadProfileAsync(My.Application.SharedSettings.ProfileName, False)

        toolsSettings = New GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings
        toolsSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)

        Dim OcpSettingsWindow As OcpSettingsWindow
        OcpSettingsWindow = New OcpSettingsWindow(SharedSettings, newOcpSettings, toolsSettings)
        OcpSettingsWindow.Owner = Me
        ' On acceptance, the edited OCP settings object replaces the application's one. The tools
        ' settings singleton is reloaded from the profile rather than set to the edited
        ' toolsSettings object.
        If OcpSettingsWindow.ShowDialog Then
            topMostMessageBox.Show(OCPResources.YouMayNeedToRestartMyriadOCPForAnyChangesToTakeEffectText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
            My.Application.OcpSettings = newOcpSettings
            ToolsSharedSettings.Current.LoadProfile(My.Application.SharedSettings.ProfileName, False)
        End If

    End Sub

#End Region

End Class
