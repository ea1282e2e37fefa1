' Context-menu handlers for a station in the main window. One handler collects a social media post
' through an edit dialog and sends it to the station. The other uploads outputs to a remote
' station and reports the outcome in a message box.
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI.Common
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.CommonCoreEnums
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadPlayoutCore6
Imports NetSparkle
Imports Telerik.Windows.Controls
Imports Hardcodet.Wpf.TaskbarNotification
Imports Telerik.Windows.Controls.Navigation

Partial Class MainWindow
    Inherits System.Windows.Window

#Region "Context Menu"
    ''' <summary>
    ''' Shows the post editor and stops if the dialog returns False; otherwise the chosen networks
    ''' become one keyword string that is sent to the station with the message.
    ''' </summary>
    Private Async Sub SocialPostAsync(item As OCPStation)
        Dim newPost As New SocialMedia.SocialMediaPostParams
        If Not UI.DbCoreUIShared.EditSocialMediaPost(Me, My.Application.MyriadDatabase, My.Application.MyriadDatabase.FileLocations.Social, My.Application.DirectoryDatabase.CurrentUser, newPost) Then Exit Sub
        Using New WaitCursor
            With newPost
                Dim networkstokeyword As String = ""
                ' A network adds its token only when its flag has a value and is True, so Twitter
                ' plus Bluesky gives "twitblue", and no selection gives an empty keyword.
                If .PostToTwitter.HasValue Then If .PostToTwitter.Value Then networkstokeyword += "twit"
                If .PostToFacebook.HasValue Then If .PostToFacebook.Value Then networkstokeyword += "face"
                If .PostToBluesky.HasValue Then If .PostToBluesky.Value Then networkstokeyword += "blue"
                If .InAppNotification.HasValue Then If .InAppNotification.Value Then networkstokeyword += "app"
                Try
                    Await item.DoSocialPostAsync(networkstokeyword, .MessageToPost, False)
                Catch ex As AggregateException
                    Dim errorline As String = ""
                    ' Joins every inner error message into one report, with a blank line between
                    ' messages.
                    For Each e As Exception In ex.InnerExceptions
                        errorline += e.Message & Environment.NewLine & Environment.NewLine
                    Next
                    DebugCode.ReportError(My.Resources.GeneralResources.SendingTheSocialPostErrorText, errorline, False)
                Catch ex As Exception
                    DebugCode.ReportError(My.Resources.GeneralResources.SendingTheSocialPostErrorText, ex, False)
                End Try
            End With
        End Using
    End Sub

    Private Async Sub UploadOutputsToRemoteStationMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Dim menuItem = DirectCast(sender, RadMenuItem)
        ' A menu item bound to anything other than a station does nothing.
        If Not (TypeOf (menuItem.DataContext) Is OCPStation) Then Exit Sub

        Dim station As OCPStation = menuItem.DataContext
        Dim result = Await ReplicateOutputsWithRemoteStationAsync(station.StationId, Connections.ReplicationDirectionEnum.Upload)
        ' When result is Nothing this comparison is False, because VB treats a Nothing string as
        ' empty; a failure message is shown as a warning and ends the handler.
        If result?.FailOrExceptionMessage > "" Then
            MessageBox.Show(result.FailOrExceptionMessage, GeneralCode.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If
        ' A negative count or a Nothing result shows no message.
        If result IsNot Nothing AndAlso result.Result >= 0 Then MessageBox.Show(String.Format(My.Resources.OCPResources.ValueOutputsWereUploadedToRemoteSystemText, result.Result), GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

#End Region


End Class
