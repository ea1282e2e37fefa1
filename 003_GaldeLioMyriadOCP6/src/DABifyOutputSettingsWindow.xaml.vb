' Edits one output's settings in a WPF dialog and saves them to the database when OK is clicked.
' The view model passed to the constructor drives the icon and description bindings. The format
' creator command edits the simple text format in place. OK validates the settings, writes them
' asynchronously, and for an output with reference 0 stores the new database reference and adds
' the output to its station before closing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadOCP6.Outputs
Imports Prism.Commands

Public Class DABifyOutputSettingsWindow
    Implements INotifyPropertyChanged

    Protected Friend Sub NotifyPropertyChanged(propName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))

    End Sub

    Private _loaded As Boolean

    Private _ViewModel As DABifyOutputSettingsViewModel

    Public Property ViewModel As DABifyOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(ByVal value As DABifyOutputSettingsViewModel)
            ' Reassigning the same instance does nothing; a Nothing property name tells WPF to
            ' refresh every binding, including OutputDescription, which raises no notification of
            ' its own.
            If Not _ViewModel Is Nothing AndAlso _ViewModel.Equals(value) Then Exit Property
            _ViewModel = value
            NotifyPropertyChanged(Nothing)

            ' The icon is read from ViewModel.Model, so the view model passed in must not be
            ' Nothing.
            OutputIcon = OCPFN.GetOutputIcon(ViewModel.Model, Me)
        End Set
    End Property

    Private _OutputIcon As ImageSource
    Public Property OutputIcon As ImageSource
        Get
            Return _OutputIcon
        End Get
        Set(ByVal value As ImageSource)
            If Not _OutputIcon Is Nothing AndAlso _OutputIcon.Equals(value) Then Exit Property
            _OutputIcon = value
            NotifyPropertyChanged("OutputIcon")
        End Set
    End Property

    Public ReadOnly Property OutputDescription As String
        Get
            If ViewModel Is Nothing Then Return ""
            Return EnumDescription(ViewModel.OutputType)
        End Get
    End Property

    Public Sub New(vm As DABifyOutputSettingsViewModel)
        InitializeComponent()
        ViewModel = vm
    End Sub

    Private Sub OutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        HelperWpf.RemoveWindowControlBoxes(Me)

        _loaded = True

    End Sub

    Private ReadOnly _ShowFormatCreatorCommand As New DelegateCommand(AddressOf ShowFormatCreator)
    Public ReadOnly Property ShowFormatCreatorCommand As DelegateCommand
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property

    Private Sub ShowFormatCreator()

        Dim win As New FormatCreatorWindow(_ViewModel.Model.Station)

        win.Owner = Me
        ' The creator starts from the current format, which is copied back only when ShowDialog
        ' returns True, so cancelling leaves the settings unchanged.
        win.FormatText = _ViewModel.Model.Settings.SimpleTextFormat

        If win.ShowDialog Then

            _ViewModel.Model.Settings.SimpleTextFormat = win.FormatText

        End If

    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Try
            ' Setting DialogResult throws if the window was not shown with ShowDialog, and the
            ' catch ignores that.
            DialogResult = False
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        'This needs to be done now
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If

    End Sub

    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Captured before the write, since a reference of 0 marks an output not yet stored.
        Dim isNew As Boolean = ViewModel.Model.Reference = 0

        Try
            ' A validation error shows its message and leaves the dialog open with nothing
            ' written.
            ViewModel.Model.Settings.ValidateSettings()
        Catch exx As Exception
            HelperWpf.TopMostMessageBox.Show(exx.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End Try

        Try

            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, ViewModel.Model.Settings, Nothing)

            If isNew Then
                ViewModel.Model.Reference = ViewModel.Model.Settings.DBReference
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If


            ' The dialog closes as accepted only after the write succeeds; on an error it is
            ' reported and the dialog stays open.
            DialogResult = True

        Catch exx As Exception
            DebugCode.ReportError(OCPResources.SavingTheOutputSettingsErrorText, exx, False)
        End Try

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
