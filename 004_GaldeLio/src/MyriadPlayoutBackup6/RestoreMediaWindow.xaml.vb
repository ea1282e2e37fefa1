Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
''' <summary>
''' Restore Media: lists the transport files a destination holds and puts the chosen ones back
''' into the media library.
''' </summary>
Partial Class RestoreMediaWindow

    ''' <summary>
    ''' The provider does both the listing and the restore; each handler passes it the destination
    ''' picked in the combo box.
    ''' </summary>
    Private ReadOnly _provider As PlayoutBackupSyncProvider

    Public Sub New(database As MyriadDatabase, provider As PlayoutBackupSyncProvider)
        InitializeComponent()
        _provider = provider
        DestinationsComboBox.ItemsSource = provider.Settings.EnabledFileSystems
        ' Preselects the first enabled file system. When that list is empty, SelectedItem stays
        ' Nothing, so both handlers return straight away.
        DestinationsComboBox.SelectedIndex = 0
    End Sub

    Private Async Sub ListButton_Click(sender As Object, e As RoutedEventArgs) Handles ListButton.Click
        Dim fs = TryCast(DestinationsComboBox.SelectedItem, FileSystem)
        If fs Is Nothing Then Return
        StatusTextBlock.Text = My.Resources.BackupResources.SyncingMediaEllipsisText
        Try
            ' The result becomes the list box's items. The status count below comes from those
            ' items, and Restore later casts the chosen ones to FileSystemItem.
            ItemsListBox.ItemsSource = Await _provider.ReadBackedUpMediaAsync(fs)
            StatusTextBlock.Text = String.Format(My.Resources.BackupResources.FoundMediaItemsOnValueEllipsisText, ItemsListBox.Items.Count, fs.Name, fs.Settings.InfoText)
        Catch ex As Exception
            ' Any failure here shows only the exception's message and leaves the previous list in
            ' place.
            StatusTextBlock.Text = ex.Message
        End Try
    End Sub

    Private Async Sub RestoreButton_Click(sender As Object, e As RoutedEventArgs) Handles RestoreButton.Click
        Dim fs = TryCast(DestinationsComboBox.SelectedItem, FileSystem)
        If fs Is Nothing OrElse ItemsListBox.SelectedItems.Count = 0 Then Return
        ' While the restore is awaited, the disabled button keeps a second one from starting;
        ' Finally turns it back on even after an error.
        RestoreButton.IsEnabled = False
        Try
            ' ToList copies the selection before the await, so the provider works on a fixed list.
            Dim restored = Await _provider.RestoreMediaAsync(fs, ItemsListBox.SelectedItems.Cast(Of FileSystemItem).ToList)
            ' For example, 3 restored out of 5 selected shows "3 / 5". The second number is read
            ' after the await, so it counts the selection as it stands then.
            StatusTextBlock.Text = $"{restored} / {ItemsListBox.SelectedItems.Count}"
        Catch ex As Exception
            StatusTextBlock.Text = ex.Message
        Finally
            RestoreButton.IsEnabled = True
        End Try
    End Sub

End Class
End Namespace
