'''<summary>
'''MainWindow
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Friend Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector
    
    Friend WithEvents ThisWindow As MainWindow
    
    Friend WithEvents SystemTrayIcon As Global.Hardcodet.Wpf.TaskbarNotification.TaskbarIcon
    
    Friend WithEvents OpenMenu As System.Windows.Controls.MenuItem
    
    Friend WithEvents ExitMenu As System.Windows.Controls.MenuItem
    
    Friend WithEvents FileMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents FileExitMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents AnywhereCloudInfoMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents BDotRAnywhereCloudSettingsMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents InstallStartAnywhereTunnelMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents SoftRestartAnywhereTunnelMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents RestartAnywhereTunnelMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents UninstallAnywhereTunnelMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents RefreshTunnelStatusMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents OpenTunnelStatusMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents StationInformationReportMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents ToolsMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents PreseedAudioMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents TestConnectionToPlayoutMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents SecurityMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents LoginMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents LogoutMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents UserManagementMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents UserHistoryMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents UserSummaryMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents DirectorySettingsMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents SettingsMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents ShowRESTInformationMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents VersionHistoryMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents CheckForUpdatesMenuSeparator As Telerik.Windows.Controls.RadMenuSeparatorItem
    
    Friend WithEvents CheckForUpdatesMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents AboutMenu As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents HistoryListView As Telerik.Windows.Controls.RadGridView
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/MyriadRES6;component/mainwindow.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ThisWindow = CType(target,MainWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.SystemTrayIcon = CType(target,Global.Hardcodet.Wpf.TaskbarNotification.TaskbarIcon)
            Return
        End If
        If (connectionId = 3) Then
            Me.OpenMenu = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.ExitMenu = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 5) Then
            Me.FileMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 6) Then
            Me.FileExitMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.AnywhereCloudInfoMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 8) Then
            Me.BDotRAnywhereCloudSettingsMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 9) Then
            Me.InstallStartAnywhereTunnelMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 10) Then
            Me.SoftRestartAnywhereTunnelMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 11) Then
            Me.RestartAnywhereTunnelMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 12) Then
            Me.UninstallAnywhereTunnelMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 13) Then
            Me.RefreshTunnelStatusMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 14) Then
            Me.OpenTunnelStatusMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 15) Then
            Me.StationInformationReportMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 16) Then
            Me.ToolsMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 17) Then
            Me.PreseedAudioMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 18) Then
            Me.TestConnectionToPlayoutMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 19) Then
            Me.SecurityMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 20) Then
            Me.LoginMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 21) Then
            Me.LogoutMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 22) Then
            Me.UserManagementMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 23) Then
            Me.UserHistoryMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 24) Then
            Me.UserSummaryMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 25) Then
            Me.DirectorySettingsMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 26) Then
            Me.SettingsMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 27) Then
            Me.ShowRESTInformationMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 28) Then
            Me.VersionHistoryMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 29) Then
            Me.CheckForUpdatesMenuSeparator = CType(target,Telerik.Windows.Controls.RadMenuSeparatorItem)
            Return
        End If
        If (connectionId = 30) Then
            Me.CheckForUpdatesMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 31) Then
            Me.AboutMenu = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 33) Then
            Me.HistoryListView = CType(target,Telerik.Windows.Controls.RadGridView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 32) Then
            Dim styleConnector As System.Windows.EventSetter = New System.Windows.EventSetter()
            styleConnector.Event = System.Windows.Controls.Control.MouseDoubleClickEvent
            styleConnector.Handler = New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.GroupsList_RowDoubleClick)
            CType(target,System.Windows.Style).Setters.Add(styleConnector)
        End If
    End Sub
End Class
