<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class HttpOutputSettingsWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents ThisWindow As Global.GaldeLio.MyriadOCP6.HttpOutputSettingsWindow
    
    Friend WithEvents ProtocolCombo As Telerik.Windows.Controls.RadComboBox
    
    Friend WithEvents PortUpDown As Telerik.Windows.Controls.RadNumericUpDown
    
    Friend WithEvents PasswordTextBox As Telerik.Windows.Controls.RadPasswordBox
    
    Friend WithEvents AddStringMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents AddFileMenuItem As Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents AlternateStringsListBox As System.Windows.Controls.ListBox
    
    Friend WithEvents OkButton As System.Windows.Controls.Button
    
    Friend WithEvents CancelButton As System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/MyriadOCP6;component/outputs/http/view/httpoutputsettingswindow.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\..\Outputs\HTTP\View\HttpOutputSettingsWindow.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ThisWindow = CType(target,Global.GaldeLio.MyriadOCP6.HttpOutputSettingsWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.ProtocolCombo = CType(target,Telerik.Windows.Controls.RadComboBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.PortUpDown = CType(target,Telerik.Windows.Controls.RadNumericUpDown)
            Return
        End If
        If (connectionId = 4) Then
            Me.PasswordTextBox = CType(target,Telerik.Windows.Controls.RadPasswordBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.AddStringMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 6) Then
            Me.AddFileMenuItem = CType(target,Telerik.Windows.Controls.RadMenuItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.AlternateStringsListBox = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 8) Then
            Me.OkButton = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 9) Then
            Me.CancelButton = CType(target,System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
