'------------------------------------------------------------------------------
' My.Application, My.Computer and My.User for a WPF application (MyType Custom).
'------------------------------------------------------------------------------
Namespace My

    ''' <summary>
    ''' HideModuleName lets callers write My.Application or My.Computer without naming the module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension

        ''' <summary>
        ''' ContextValue keeps a separate value for each execution context, so the lazy creation in
        ''' Computer and User happens once per context rather than once per process.
        ''' </summary>
        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.MyServices.Internal.ContextValue(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private ReadOnly s_User As New Global.Microsoft.VisualBasic.MyServices.Internal.ContextValue(Of Global.Microsoft.VisualBasic.ApplicationServices.User)

        ''' <summary>The running application.</summary>
        Friend ReadOnly Property Application() As Global.GaldeLio.MyriadOCP6.Application
            Get
                ' The cast throws when Application.Current is some other Application type, and
                ' yields Nothing when no WPF application is running.
                Return CType(Global.System.Windows.Application.Current, Global.GaldeLio.MyriadOCP6.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                If s_Computer.Value Is Nothing Then s_Computer.Value = New Global.Microsoft.VisualBasic.Devices.Computer
                Return s_Computer.Value
            End Get
        End Property

        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                If s_User.Value Is Nothing Then s_User.Value = New Global.Microsoft.VisualBasic.ApplicationServices.User
                Return s_User.Value
            End Get
        End Property

    End Module

End Namespace
