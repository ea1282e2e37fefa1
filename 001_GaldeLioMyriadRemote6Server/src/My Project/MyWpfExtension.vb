#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.MyServices.Internal.ContextValue(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private ReadOnly s_User As New Global.Microsoft.VisualBasic.MyServices.Internal.ContextValue(Of Global.Microsoft.VisualBasic.ApplicationServices.User)

        ''' <summary>
        ''' Returns the application object for the running application
        ''' </summary>
        <Global.System.Diagnostics.DebuggerHidden()> _
        Friend ReadOnly Property Application() As Application
            Get
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerHidden()> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                If s_Computer.Value Is Nothing Then s_Computer.Value = New Global.Microsoft.VisualBasic.Devices.Computer
                Return s_Computer.Value
            End Get
        End Property

        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerHidden()> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                If s_User.Value Is Nothing Then s_User.Value = New Global.Microsoft.VisualBasic.ApplicationServices.User
                Return s_User.Value
            End Get
        End Property
    End Module
End Namespace

#End If
