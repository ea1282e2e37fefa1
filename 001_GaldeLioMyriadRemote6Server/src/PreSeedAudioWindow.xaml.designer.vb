<Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
Partial Public Class PreSeedAudioWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents ThisPreSeedAudioWindow As PreSeedAudioWindow
    
    Friend WithEvents StartIdTextBox As Telerik.Windows.Controls.RadNumericUpDown
    
    Friend WithEvents BrowseMediaStartButton As System.Windows.Controls.Button
    
    Friend WithEvents EndIdTextBox As Telerik.Windows.Controls.RadNumericUpDown
    
    Friend WithEvents BrowseMediaEndButton As System.Windows.Controls.Button
    
    Friend WithEvents StopButton As System.Windows.Controls.Button
    
    Friend WithEvents StartButton As System.Windows.Controls.Button
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/MyriadRES6;component/preseedaudiowindow.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\..\DATABASE\PREBUFFERWINDOWS\PreSeedAudioWindow.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.ThisPreSeedAudioWindow = CType(target,PreSeedAudioWindow)
            Return
        End If
        If (connectionId = 2) Then
            Me.StartIdTextBox = CType(target,Global.Telerik.Windows.Controls.RadNumericUpDown)
            Return
        End If
        If (connectionId = 3) Then
            Me.BrowseMediaStartButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 4) Then
            Me.EndIdTextBox = CType(target,Global.Telerik.Windows.Controls.RadNumericUpDown)
            Return
        End If
        If (connectionId = 5) Then
            Me.BrowseMediaEndButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 6) Then
            Me.StopButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 7) Then
            Me.StartButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
