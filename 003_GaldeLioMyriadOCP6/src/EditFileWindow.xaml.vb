' Dialog that edits one FileFtpFileSettings object passed to the constructor, alongside the
' station used by the format editor and a flag for FTP targets. The browse and format commands
' write into that object as soon as each sub-dialog is accepted, so nothing here restores earlier
' values on Cancel. OK validates with the FTP flag and closes only when validation does not throw.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.Common6.UI
Imports Prism.Commands

Public Class EditFileWindow
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Private ReadOnly _station As OCPStation

    Private _IsFtpServer As Boolean

    Public Property IsFtpServer As Boolean
        Get
            Return _IsFtpServer
        End Get
        Set(value As Boolean)
            ' Notifies only on a real change, so passing False from the constructor leaves the
            ' default False and raises nothing.
            If Not _IsFtpServer.Equals(value) Then
                _IsFtpServer = value
                NotifyPropertyChanged("IsFtpServer")
            End If
        End Set
    End Property

    Sub New(ByVal settings As FileFtpFileSettings, ByVal station As OCPStation, ByVal isFtpServer As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _station = station
        Settings = settings
        IsFtpServer = isFtpServer
    End Sub

    Private ReadOnly _BrowseSourceFileCommand As New DelegateCommand(AddressOf BrowseSourceFile)

    Public ReadOnly Property BrowseSourceFileCommand As DelegateCommand
        Get
            Return _BrowseSourceFileCommand
        End Get
    End Property

    ''' <summary>
    ''' If the current source path cannot be split, the exception is swallowed and the dialog opens
    ''' with its own defaults. A cancelled dialog returns False or Nothing, which leaves SourceFile
    ''' unchanged.
    ''' </summary>
    Private Sub BrowseSourceFile()
        Dim dlg = New Microsoft.Win32.OpenFileDialog()
        Try
            dlg.InitialDirectory = Path.GetDirectoryName(Settings.SourceFile)
            dlg.FileName = Path.GetFileName(Settings.SourceFile)
        Catch ex As Exception
            'Ignore;
        End Try
        Try
            If dlg.ShowDialog() Then Settings.SourceFile = dlg.FileName
        Catch ex As Exception
            'ignore
        End Try
    End Sub

    Private ReadOnly _BrowseDestFileCommand As New DelegateCommand(AddressOf BrowseDestFile)

    Public ReadOnly Property BrowseDestFileCommand As DelegateCommand
        Get
            Return _BrowseDestFileCommand
        End Get
    End Property

    ''' <summary>
    ''' Same flow as BrowseSourceFile, but with a save dialog and DestinationFile.
    ''' </summary>
    Private Sub BrowseDestFile()
        Dim dlg = New Microsoft.Win32.SaveFileDialog()
        Try
            dlg.InitialDirectory = Path.GetDirectoryName(Settings.DestinationFile)
            dlg.FileName = Path.GetFileName(Settings.DestinationFile)
        Catch ex As Exception
            'Ignore;
        End Try
        Try
            If dlg.ShowDialog() Then Settings.DestinationFile = dlg.FileName
        Catch ex As Exception
            'ignore
        End Try
    End Sub

    Private ReadOnly _ShowFormatCreatorCommand As New DelegateCommand(AddressOf ShowFormatCreator)

    Public ReadOnly Property ShowFormatCreatorCommand As DelegateCommand
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property

    ''' <summary>
    ''' The current SimpleTextFormat goes in, and the edited format is copied back only when the
    ''' creator returns True.
    ''' </summary>
    Private Sub ShowFormatCreator()
        Dim dlg = New FormatCreatorWindow(_station)
        dlg.SelectedStation = _station
        dlg.Owner = Me
        dlg.FormatText = Settings.SimpleTextFormat
        If dlg.ShowDialog() Then Settings.SimpleTextFormat = dlg.FormatText
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        CancelButton.IsEnabled = False
        DialogResult = False
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        Try
            ' Any exception counts as a validation failure: it is reported, the handler returns,
            ' and the window stays open for correction.
            Settings.ValidateSettings(_IsFtpServer)
        Catch ex As Exception
            DebugCode.ReportError(Global.GaldeLio.MyriadOCP6.My.Resources.OCPResources.SavingTheFileSettingsText, ex, False, False)
            Exit Sub
        End Try

        ' Setting DialogResult closes a window opened with ShowDialog and hands True to the
        ' caller.
        DialogResult = True
    End Sub

    Private _settings As FileFtpFileSettings

    Public Property Settings As FileFtpFileSettings
        Get
            Return _settings
        End Get
        Set(value As FileFtpFileSettings)
            ' A Nothing backing field always takes the new value and notifies; otherwise only a
            ' value that is not Equals to the current one does.
            If _settings Is Nothing OrElse Not _settings.Equals(value) Then
                _settings = value
                NotifyPropertyChanged("Settings")
            End If
        End Set
    End Property

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' Runs once the native window handle exists; the background hook is applied only under the
        ' dark theme.
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub
End Class
