' Dialog that edits three settings objects handed in by the caller and exposes them as properties
' that raise change notifications. OK validates the shared settings, then saves the OCP settings
' (if any), the shared settings and the tools settings in that order. A failed save stops the
' handler and leaves the dialog open, so DialogResult becomes True only when every step succeeds.
' A command asks for confirmation, then registers firewall exceptions for the feed base port plus
' port 9181. On load the window follows the current thread culture, and under a dark theme its
' background is hooked once the window source exists.
Imports System.Windows

''' <summary>
''' Interaction logic for OcpSettingsWindow.xaml
''' </summary>
Public Class OcpSettingsWindow
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Notify Property Changed"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every property setter below calls this only when its value actually changes, so bindings
    ''' refresh without redundant events.
    ''' </summary>
    Protected Friend Overloads Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
    End Sub
#End Region

    ''' <summary>
    ''' The settings objects are assigned after InitializeComponent, so their change notifications
    ''' are raised once the XAML has loaded.
    ''' </summary>
    Public Sub New(ByVal sharedSettings As GaldeLio.MyriadDatabaseCore6.SharedSettings, ByVal settings As OcpSettings, ByVal toolsSharedSettings As GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings)
        InitializeComponent()
        Me.SharedSettings = sharedSettings
        Me.Settings = settings
        Me.ToolsSharedSettings = toolsSharedSettings
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        'Do validation prior to closing the form
        If Me._SharedSettings.ValidateSettings(GaldeLio.MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.All, False) = GaldeLio.MyriadDatabaseCore6.SharedSettings.ValidationResult.Success Then
            ' A Nothing Settings counts as success, so the shared and tools settings still save
            ' without OCP settings; a failed OCP save keeps the dialog open without a message from
            ' here.
            If Me.Settings Is Nothing OrElse Me.Settings.SaveProfile() Then
                'Save these settings only if the OCPSettings passes
                If Not Me.SharedSettings.SaveProfile() Then
                    HelperWpf.TopMostMessageBox.Show(My.Resources.DatabaseResources.FileLocationsCouldNotBeSavedText, GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    ' Leaving before DialogResult is set keeps the window open for another try;
                    ' anything saved earlier in this handler stays saved.
                    Exit Sub
                End If

                If Not Me.ToolsSharedSettings.SaveProfile() Then
                    System.Windows.MessageBox.Show(My.Resources.DatabaseResources.ToolsSharedSettingsCouldNotBeSavedText, GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' Setting DialogResult closes a window shown with ShowDialog and makes that call
                ' return True.
                Me.DialogResult = True
            End If
        End If
    End Sub

    Private Sub OcpSettingsWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' WPF formats bound numbers and dates using the en-US language by default; this makes them
        ' follow the user's culture instead.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        HelperWpf.RemoveWindowControlBoxes(Me)
    End Sub

    Public ReadOnly Property ApplicationTitle As String
        Get
            Return GeneralCode.GetApplicationTitle()
        End Get
    End Property

    Private _SharedSettings As GaldeLio.MyriadDatabaseCore6.SharedSettings
    Public Property SharedSettings() As GaldeLio.MyriadDatabaseCore6.SharedSettings
        Get
            Return Me._SharedSettings
        End Get
        Set(ByVal value As GaldeLio.MyriadDatabaseCore6.SharedSettings)
            ' Equality uses the held object's Equals; while the field is Nothing the assignment
            ' and notification always happen, even when value is also Nothing.
            If Me._SharedSettings Is Nothing OrElse Not Me._SharedSettings.Equals(value) Then
                Me._SharedSettings = value
                Me.NotifyPropertyChanged("SharedSettings")
            End If
        End Set
    End Property

    Private _Settings As OcpSettings
    Public Property Settings As OcpSettings
        Get
            Return Me._Settings
        End Get
        Set(ByVal Value As OcpSettings)
            If Me._Settings Is Nothing OrElse Not Me._Settings.Equals(Value) Then
                Me._Settings = Value
                Me.NotifyPropertyChanged("Settings")
            End If
        End Set
    End Property

    Private _ToolsSharedSettings As GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings
    Public Property ToolsSharedSettings As GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings
        Get
            Return Me._ToolsSharedSettings
        End Get
        Set(ByVal Value As GaldeLio.MyriadPlayout6.Tools.ToolsSharedSettings)
            If Me._ToolsSharedSettings Is Nothing OrElse Not Me._ToolsSharedSettings.Equals(Value) Then
                Me._ToolsSharedSettings = Value
                Me.NotifyPropertyChanged("ToolsSharedSettings")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Built with no CanExecute delegate, so the command is always enabled.
    ''' </summary>
    Private _CreateFirewallExceptionsCommand As New Prism.Commands.DelegateCommand(AddressOf CreateFirewallExceptions)
    Public ReadOnly Property CreateFirewallExceptionsCommand As Prism.Commands.DelegateCommand
        Get
            Return Me._CreateFirewallExceptionsCommand
        End Get
    End Property

    Private Sub CreateFirewallExceptions()
        'Query user to make sure they are OK with this...
        If MessageBox.Show(My.Resources.OCPResources.AreYouSureCreateFirewallExceptionsForMyriadOCPPromptText, GeneralCode.GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub
        Dim port As Integer = OcpEngine.FeedBasePort
        Dim url As String = String.Format("http://+:{0}/", port.ToString)
        Dim ports As List(Of Integer) = New List(Of Integer)({port, 9181})
        ' The restart prompt appears only when SetupFirewallOptions returns True; a False result
        ' shows nothing here.
        If GaldeLio.MyriadMediaEngineCore6.Connections.Firewall.SetupFirewallOptions(url, ports, False) Then System.Windows.MessageBox.Show(My.Resources.OCPResources.RestartMyriadOCPForFirewallChangesPromptText, GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        ' At this point the window's source exists, and the background hook is applied only under
        ' a dark theme.
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then GaldeLio.Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        MyBase.OnSourceInitialized(e)
    End Sub
End Class
