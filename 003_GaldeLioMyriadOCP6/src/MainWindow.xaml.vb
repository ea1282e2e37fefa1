' Main window of the OCP application. It exposes Prism DelegateCommands for XAML to bind to, the
' current OcpEngine and the selected OCPStation, and raises PropertyChanged so bindings refresh.
' On Loaded it takes the engine from the application, builds the title and wires collection-change
' handlers. Setting the engine selects its first station. Changing the selected station
' re-evaluates the can-execute state of the station commands, so menu items and buttons enable or
' disable with the selection.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics
Imports GaldeLio.Common6.Database
Imports GaldeLio.Common6.MyStrings
Imports GaldeLio.Common6.XSD.OCP
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Reports
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadPlayout6
Imports GaldeLio.MyriadPlayout6.Tools
Imports Prism.Commands
Imports System.Windows.Controls
Imports ComboBox = System.Windows.Controls.ComboBox
Imports ListBox = System.Windows.Controls.ListBox
Imports Sections = GaldeLio.MyriadDatabaseCore6.Sections
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Windows.Data
Imports System.Windows.Media.Animation
Imports System.Xml.Linq
Imports GaldeLio.Common6.UI.WPF
Imports GaldeLio.Directory6.UI
Imports FluentFTP
Imports Microsoft.AspNet.SignalR.Client
Imports MyriadDatabaseHelpers6.Database.Import
Imports Microsoft.VisualBasic.CompilerServices
Imports GaldeLio.Common6.Converters
Imports GaldeLio.MyriadDatabaseCore6.Assets
Imports GaldeLio.MyriadDatabaseCore6.LiveToAirLogs
Imports GaldeLio.MyriadOCP6.My
Imports GaldeLio.MyriadDatabaseCore6.Scheduling
Imports GaldeLio.MyriadDatabaseCore6.Templates
Imports GaldeLio.MyriadDatabaseCore6.UI.Controls
Imports GaldeLio.MyriadDatabaseCore6.UI.Windows
Imports GaldeLio.MyriadDatabaseCore6.Windows
Imports GaldeLio.MyriadMediaEngineCore6.UI.Windows.Soundcards
Imports GaldeLio.MyriadPlayout6.LiveToAir
Imports GaldeLio.MyriadPlayout6.Playout
Imports GaldeLio.MyriadOCP6.My.Resources
Imports Newtonsoft.Json
Imports XmlHelper = MyriadDatabaseHelpers6.Database.XmlHelper

Partial Friend Class MainWindow
    Inherits System.Windows.Window
    Implements INotifyPropertyChanged


    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Prism Commands "

#Region "Menu Commands - Exit"

    Private ReadOnly _WindowWatcher As WindowWatcher = New WindowWatcher(Me)


    Private _ExitCommand As New DelegateCommand(AddressOf ExitApplication)

    Public ReadOnly Property ExitCommand() As DelegateCommand
        Get
            Return _ExitCommand
        End Get
    End Property

    ''' <summary>
    ''' This only closes this window; whether the process then ends depends on the application's
    ''' shutdown mode and any close handlers.
    ''' </summary>
    Private Sub ExitApplication()
        Me.Close()
    End Sub

#End Region

#Region "Menu Commands - Open OCP Window"

    Private _OpenOcpCommand As New DelegateCommand(AddressOf OpenOcp)

    Public ReadOnly Property OpenOcpCommand() As DelegateCommand
        Get
            Return _OpenOcpCommand
        End Get
    End Property

    ''' <summary>
    ''' This restores the window: Show makes it visible, ShowInTaskbar puts back its taskbar button,
    ''' Normal undoes minimising, and Activate brings it to the front. Any exception is caught and
    ''' ignored, so a failure leaves the window as it was without reporting.
    ''' </summary>
    Private Sub OpenOcp()
        Try
            Me.Show()
            Me.ShowInTaskbar = True
            Me.WindowState = WindowState.Normal
            Me.Activate()
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This passes the application's shared settings through the window so XAML bindings on the
    ''' window can reach them.
    ''' </summary>
    Public ReadOnly Property SharedSettings() As SharedSettings
        Get
            Return My.Application.SharedSettings
        End Get
    End Property

    Public ReadOnly Property ToolsSharedSettings As ToolsSharedSettings
        Get
            Return ToolsSharedSettings.Current
        End Get
    End Property

#End Region

    ''' <summary>
    ''' On first read the getter pulls the engine from the application, going through the setter so
    ''' that change notification and station selection still happen.
    ''' </summary>
    Public Property OcpEngine() As OcpEngine
        Get
            If (_OcpEngine Is Nothing) Then
                Me.OcpEngine = My.Application.OcpEngine
            End If

            Return _OcpEngine
        End Get
        Set(ByVal value As OcpEngine)

            ' This assigns only when the field is empty or the value differs, so assigning the
            ' same engine again neither notifies nor resets the selected station.
            If ((_OcpEngine Is Nothing) _
                        OrElse (Not _OcpEngine.Equals(value))) Then

                _OcpEngine = value
                Me.NotifyPropertyChanged("OcpEngine")

                ' This selects the first station, or Nothing when the engine is Nothing or its
                ' station list is Nothing or empty. For example, stations A and B give A as the
                ' selection.
                SelectedStation = _OcpEngine?.OCPStations?.FirstOrDefault()
            End If
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets Handles clauses on engine events follow whatever engine the property setter
    ''' assigns.
    ''' </summary>
    Private WithEvents _OcpEngine As OcpEngine

#Region " Loading "

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DebugCode.EnterMethod()

        ' WPF formats bound dates and numbers as en-US unless Language is set. Using the thread
        ' culture makes the display match the user's regional settings.
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        Dim app = My.Application

        Me.OcpEngine = My.Application.OcpEngine

        Dim Title As String = app.Info.Title

        ' The default profile is left out of the title. A profile named Studio2 gives "AppTitle
        ' (Profile: Studio2) DatabaseName".
        If Not app.SharedSettings.ProfileName.Equals("Profile1", StringComparison.CurrentCultureIgnoreCase) Then
            Title &= $" (Profile: {app.SharedSettings.ProfileName})"
        End If

        Title &= " " & My.MyWpfExtension.Application.MyriadDatabase.DatabaseName

        If app.ForceStandardMode Then
            Title &= My.Resources.OCPResources.StandardModeOverrideParenthesesText
        End If

        Me.Title = Title

        SystemTrayIcon.ToolTipText = My.Application.Info.Title

        ' This handler keeps the history list scrolled to the newest entry as items are added.
        AddHandler (CType(HistoryListView.Items, INotifyCollectionChanged)).CollectionChanged, AddressOf HistoryListView_CollectionChanged

        ' These are raised after load so bindings created before the engine was assigned read the
        ' current values.
        NotifyPropertyChanged("AppLog")
        NotifyPropertyChanged("OcpEngine")

        ' Adding or removing stations can change whether editing is allowed, so the edit command
        ' is re-queried. This handler is not detached here and lives as long as the engine's
        ' station collection.
        AddHandler app.OcpEngine.OCPStations.CollectionChanged,
            Sub(sender2 As Object, e2 As NotifyCollectionChangedEventArgs)
                EditStationCommand.RaiseCanExecuteChanged()
            End Sub

        ' This gives the edit command its initial can-execute state before any collection change
        ' happens.
        EditStationCommand.RaiseCanExecuteChanged()

        DisplayVersionHistoryInformation(False)

        DebugCode.ExitMethod()
    End Sub

#End Region

#Region "Tray Icon"

    Public Sub ShowBalloonTip(title As String, message As String, icon As Hardcodet.Wpf.TaskbarNotification.BalloonIcon)
        SystemTrayIcon.ShowBalloonTip(title, message, icon)
    End Sub

#End Region

#Region " History "

    Private Sub HistoryListView_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Only Add scrolls, and only to the first of the new items. Removals, resets and moves
        ' leave the scroll position alone.
        If (e.Action = NotifyCollectionChangedAction.Add) Then
            HistoryListView.ScrollIntoView(e.NewItems(0))
        End If
    End Sub

#End Region

#Region " Selected Station "

    Private _SelectedStation As OCPStation

    Public Property SelectedStation() As OCPStation
        Get
            Return _SelectedStation
        End Get
        Set(ByVal value As OCPStation)
            ' When the field is Nothing, even assigning Nothing passes this check and notifies
            ' again.
            If ((_SelectedStation Is Nothing) _
                        OrElse (Not _SelectedStation.Equals(value))) Then

                _SelectedStation = value
                Me.NotifyPropertyChanged("SelectedStation")

                ' Each station-dependent command re-runs its can-execute check so bound controls
                ' reflect the new selection.
                EditStationCommand.RaiseCanExecuteChanged()
                ManualUpdateCommand.RaiseCanExecuteChanged()
                ShowFormatCreatorCommand.RaiseCanExecuteChanged()
                OpenHistoryCommand.RaiseCanExecuteChanged()
                SocialPostCommand.RaiseCanExecuteChanged()
                ImportFromSECommand.RaiseCanExecuteChanged()
            End If

        End Set
    End Property

#End Region

    Private _ExportOutputSettingsCommand As New DelegateCommand(Of OcpOutputBase)(AddressOf ExportOutputSettings, AddressOf CanExportOutputSettings)

    Public ReadOnly Property ExportOutputSettingsCommand() As DelegateCommand(Of OcpOutputBase)
        Get
            Return _ExportOutputSettingsCommand
        End Get
    End Property

    ''' <summary>
    ''' A Nothing output or a cancelled dialog does nothing. Otherwise the file holds an XML
    ''' declaration line followed by a root element wrapping the output's own XElement.
    ''' </summary>
    Private Sub ExportOutputSettings(output As OcpOutputBase)

        If (output IsNot Nothing) Then

            Dim sfd As New Microsoft.Win32.SaveFileDialog

            sfd.Title = My.Resources.GeneralResources.SelectFilenameText
            sfd.Filter = "Myriad OCP output settings files (*.xml)|*.xml|All files (*.*)|*.*"
            sfd.FileName = ".xml"

            ' ShowDialog returns a nullable Boolean, and If treats both Nothing and False as
            ' cancelled.
            If sfd.ShowDialog Then

                Dim fileContents As String = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & Environment.NewLine

                Dim xml As New XElement("galdeLio.Ocp5")
                xml.Add("")
                xml.Add(output.ToXElement)

                fileContents &= xml.ToString

                ' A write failure is reported through DebugCode.ReportError with the chosen
                ' filename and is not rethrown.
                Try
                    File.WriteAllText(sfd.FileName, fileContents)
                Catch ex As Exception
                    DebugCode.ReportError(String.Format(My.Resources.OCPResources.SavingOutputSettingsToFileErrorText, sfd.FileName), ex, False)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' This returns True for every argument, including Nothing, which ExportOutputSettings then
    ''' ignores.
    ''' </summary>
    Private Function CanExportOutputSettings(arg As OcpOutputBase) As Boolean
        Return True
    End Function

    Private _ShowUpdateStatusCommand As New DelegateCommand(Of OcpOutputBase)(AddressOf ShowUpdateStatus)

    Public ReadOnly Property ShowUpdateStatusCommand() As DelegateCommand(Of OcpOutputBase)
        Get
            Return _ShowUpdateStatusCommand
        End Get
    End Property

    ''' <summary>
    ''' Nothing is shown when the output or its update status is Nothing. Otherwise the status code,
    ''' description and body are copied into an OutputStatus and shown in a modal window owned by
    ''' this one.
    ''' </summary>
    Private Sub ShowUpdateStatus(output As OcpOutputBase)
        If (output?.UpdateStatus IsNot Nothing) Then
            Dim os = New OutputStatus(output.UpdateStatus.Code, output.UpdateStatus.Description, output.UpdateStatus.Body)

            Dim fw As UpdateStatusWindow = New UpdateStatusWindow(os)
            fw.Owner = Me
            fw.ShowDialog()
        End If
    End Sub

#Region " Output Settings "

#Region " Remove "

    Private _RemoveOutputCommand As New DelegateCommand(Of OcpOutputBase)(AddressOf RemoveOutputAsync)
    Public ReadOnly Property RemoveOutputCommand() As DelegateCommand(Of OcpOutputBase)
        Get
            Return _RemoveOutputCommand
        End Get
    End Property

#End Region

#Region " Add "

    Private _AddOutputCommand As New DelegateCommand(Of OCPStation)(AddressOf AddOutput)
    Public ReadOnly Property AddOutputCommand() As DelegateCommand(Of OCPStation)
        Get
            Return _AddOutputCommand
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' The commands built with a can-execute function depend on the selected station, and the
    ''' SelectedStation setter raises CanExecuteChanged on them.
    ''' </summary>
    Private _OpenHistoryCommand As New DelegateCommand(Of OCPStation)(AddressOf OpenHistory, AddressOf CanOpenHistory)

    Private _EditOutputCommand As New DelegateCommand(Of OcpOutputBase)(AddressOf EditOutputAsync, AddressOf CanEditOutput)

    Private _EditStationCommand As New DelegateCommand(Of OCPStation)(AddressOf ExecuteEditStation, AddressOf CanExecuteEditStation)

#Region " App Settings "

    ''' <summary>
    ''' The settings command takes no parameter and is not tied to a station, so station changes do
    ''' not re-query it.
    ''' </summary>
    Private _AppSettingsCommand As New DelegateCommand(AddressOf ExecuteOcpSettingsAsync, AddressOf CanExecuteOcpSettings)

#End Region

#Region " Update "

    Private _CheckForUpdatesCommand As New DelegateCommand(AddressOf CheckForUpdatesAsync)

#End Region

    Private _ManualUpdateCommand As New DelegateCommand(Of OCPStation)(AddressOf ManualUpdate, AddressOf CanManualUpdate)

    Private _ShowFormatCreatorCommand As New DelegateCommand(Of OCPStation)(AddressOf ShowFormatCreator, AddressOf CanShowFormatCreator)

    Private _SocialPostCommand As New DelegateCommand(Of OCPStation)(AddressOf SocialPostAsync, AddressOf CanDoSocialPost)

    Private _ImportFromSECommand As New DelegateCommand(Of OCPStation)(AddressOf ImportFromSE, AddressOf CanImportFromSE)

#Region " PropertyChanged "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Callers pass property names as literal strings, so renaming a property needs the matching
    ''' string changed or its bindings stop refreshing.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

#End Region

End Class
