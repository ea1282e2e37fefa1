' Lets the user edit the settings of an FTP file output held in a view model, and the list of
' files that output publishes. Add, edit and delete are Prism commands that open an EditFileWindow
' child dialog and change the view model's Files collection. Selection changes in the files list
' refresh whether edit and delete can run. The password is copied into the PasswordBox on
' construction and read back only on OK. OK validates the settings, asks for confirmation when no
' files were added, and writes the settings to the database; an output whose Reference was 0 then
' takes its database reference and is added to its station.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

''' <summary>
''' Window for the user to edit the configuration settings for a file FTP output
''' </summary>
Public Class FileFtpOutputSettingsWindow
    Implements INotifyPropertyChanged

#Region " INotifyPropertyChanged "
    ''' <summary>
    ''' Use this event to notify that a property value has changed
    ''' </summary>
    ''' <param name="propName">String name of the property which has changed</param>
    ''' <remarks>Use the function NameOf(Keyword) to get the
    ''' name of the keyword to send as the propName.</remarks>
    Protected Friend Overloads Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

    Private _ViewModel As FileFtpOutputSettingsViewModel
    Public Property ViewModel As FileFtpOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As FileFtpOutputSettingsViewModel)
            ' On the first assignment `_ViewModel` is Nothing, so the value is always stored;
            ' later assignments of an equal view model raise no notification.
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                NotifyPropertyChanged("ViewModel")

                ' only set output icon after model's been set
                OutputIcon = GetOutputIcon(ViewModel.Model, Me)
            End If
        End Set
    End Property

    Private _OutputIcon As ImageSource
    Public Property OutputIcon As ImageSource
        Get
            Return _OutputIcon
        End Get
        Set(value As ImageSource)
            If _OutputIcon Is Nothing OrElse Not _OutputIcon.Equals(value) Then
                _OutputIcon = value
                NotifyPropertyChanged("OutputIcon")
            End If
        End Set
    End Property

    Public ReadOnly Property OutputDescription As String
        Get
            ' Returns an empty string while no view model is assigned.
            If ViewModel IsNot Nothing Then Return EnumDescription(ViewModel.OutputType)

            Return ""
        End Get
    End Property
    Public Sub New(vm As FileFtpOutputSettingsViewModel)
        InitializeComponent()
        ViewModel = vm

        ' A PasswordBox's Password is not a dependency property, so it is copied in by hand here
        ' and copied back in OkButton_Click. This needs ViewModel to be set on the line before.
        PasswordTextbox.Password = ViewModel.Password
    End Sub

    Private Sub FileFtpOutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF formats bound values as en-US by default, so the window's Language is set from the
        ' current thread culture.
        Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        'remove grip and min max button
        RemoveWindowControlBoxes(Me)
    End Sub

#Region "AddFileCommand"
    ''' <summary>
    ''' Has no CanExecute delegate, so adding is always enabled.
    ''' </summary>
    Private _AddFileCommand As New Prism.Commands.DelegateCommand(AddressOf AddFile)
    Public ReadOnly Property AddFileCommand As Prism.Commands.DelegateCommand
        Get
            Return _AddFileCommand
        End Get
    End Property

    Private Sub AddFile()
        Dim newFile As New FileFtpFileSettings()
        Dim win As New EditFileWindow(newFile, ViewModel.Model.Station, ViewModel.Model.Settings.PublishToFtp)
        win.Owner = Me
        ' ShowDialog returns a nullable Boolean; Nothing counts as False, so the new entry is
        ' added only when the dialog returns True.
        If win.ShowDialog Then
            ViewModel.Files.Add(newFile)
            FilesListview.SelectedItem = newFile
        End If
    End Sub
#End Region

#Region "EditFileCommand"
    Private _EditFileCommand As New Prism.Commands.DelegateCommand(AddressOf EditFile, AddressOf CanEditFile)
    Public ReadOnly Property EditFileCommand As Prism.Commands.DelegateCommand
        Get
            Return _EditFileCommand
        End Get
    End Property

    Private Sub EditFile()
        Dim file As FileFtpFileSettings = TryCast(FilesListview.SelectedItem, FileFtpFileSettings)
        If file Is Nothing Then Exit Sub

        ' copy data - changes may get cancelled in edit window
        Dim newData As New FileFtpFileSettings
        newData.AddNoCacheTags = file.AddNoCacheTags
        newData.AddRefreshTag = file.AddRefreshTag
        newData.CreateNumberedVersions = file.CreateNumberedVersions
        newData.DestinationFile = file.DestinationFile
        newData.RefreshTagValue = file.RefreshTagValue
        newData.SourceFile = file.SourceFile
        newData.SimpleTextFormat = file.SimpleTextFormat

        Dim win As New EditFileWindow(newData, ViewModel.Model.Station, ViewModel.Model.Settings.PublishToFtp)
        win.Owner = Me
        ' The selected object is updated in place rather than replaced, so its position in Files
        ' and the list selection are kept.
        If win.ShowDialog Then
            ' screen data copied to newData only on dialog ok
            file.AddNoCacheTags = newData.AddNoCacheTags
            file.AddRefreshTag = newData.AddRefreshTag
            file.CreateNumberedVersions = newData.CreateNumberedVersions
            file.DestinationFile = newData.DestinationFile
            file.RefreshTagValue = newData.RefreshTagValue
            file.SourceFile = newData.SourceFile
            file.SimpleTextFormat = newData.SimpleTextFormat
        End If
    End Sub

    Private Function CanEditFile() As Boolean
        ' The null-conditional makes this False while FilesListview has not been created yet.
        Return FilesListview?.SelectedItem IsNot Nothing
    End Function
#End Region

#Region "DeleteFileCommand"
    Private _DeleteFileCommand As New Prism.Commands.DelegateCommand(AddressOf DeleteFile, AddressOf CanDeleteFile)
    Public ReadOnly Property DeleteFileCommand As Prism.Commands.DelegateCommand
        Get
            Return _DeleteFileCommand
        End Get
    End Property

    Private Function CanDeleteFile() As Boolean
        Return FilesListview?.SelectedItem IsNot Nothing
    End Function

    Private Sub DeleteFile()
        Dim removing As FileFtpFileSettings = TryCast(FilesListview.SelectedItem, FileFtpFileSettings)
        If removing Is Nothing Then Exit Sub

        Dim fileName As String = removing.SourceFile
        ' If GetFileName throws, the prompt falls back to showing the full SourceFile text.
        Try
            fileName = IO.Path.GetFileName(removing.SourceFile)
        Catch ex As Exception
        End Try

        If TopMostMessageBox.Show(String.Format(GeneralResources.DeleteTheFilePromptText, fileName), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ViewModel.Files.Remove(removing)

            ' update command can execute
            DeleteFileCommand.RaiseCanExecuteChanged()
            EditFileCommand.RaiseCanExecuteChanged()
        End If

    End Sub
#End Region

    Private Sub FilesListview_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles FilesListview.SelectionChanged
        DeleteFileCommand.RaiseCanExecuteChanged()
        EditFileCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        ' Setting DialogResult closes the modal window with a False result.
        DialogResult = False
    End Sub

    Private Sub FilesListview_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' Double-clicking uses the edit command and respects its CanExecute, so it does nothing
        ' when no file is selected.
        If EditFileCommand.CanExecute() Then
            EditFileCommand.Execute()
        End If
    End Sub

    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' A zero Reference marks an output not yet stored. This is read before the write, because
        ' the Reference is reassigned from `Settings.DBReference` afterwards.
        Dim newStationOutput As Boolean = ViewModel.Model.Reference = 0

        Try
            ' If validation fails, its message is shown and the window stays open for correction.
            ViewModel.Model.Settings.ValidateSettings()
        Catch ex As Exception
            TopMostMessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End Try

        If Not ViewModel.Files.Any() Then
            Dim msg As String = String.Format(My.Resources.OCPResources.NotAddedAnyFilesToOutputDoYouWantToContinuePromptText, vbLf)
            If TopMostMessageBox.Show(msg, GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub
        End If

        'set password from passwordTextbox
        ViewModel.Model.Settings.Password = PasswordTextbox.Password

        Dim saved As Boolean = False
        Try
            ' The settings are written before the output is added to the station. If the write
            ' throws, the station is left unchanged.
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, ViewModel.Model.Settings, Nothing)

            ' was created only on ok - save output in given ocp station
            If newStationOutput Then
                ViewModel.Model.Reference = ViewModel.Model.Settings.DBReference
                ' An output that already has a reference is not added again.
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If
            saved = True
        Catch ex As Exception
            ReportError(My.Resources.OCPResources.SavingTheOutputSettingsErrorText, ex, False)
        End Try

        ' A failed save still closes the dialog, with False, after the error has been reported.
        DialogResult = saved
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        ' The window handle exists once SourceInitialized has run, so the dark-theme background
        ' hook is attached here rather than in the constructor.
        MyBase.OnSourceInitialized(e)
        ' we are going to be changing the appearance of this window to work with dark colours, so hook it in to handle this
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub

End Class
