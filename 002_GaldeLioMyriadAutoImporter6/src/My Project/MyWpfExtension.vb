Namespace My

  ''' <summary>My.Application (this program's Application), My.Computer and My.User for WPF.</summary>
  <HideModuleName>
  Friend Module MyWpfExtension

    ''' <summary>
    ''' Created once along with the module and returned on every access, so all callers share one
    ''' instance.
    ''' </summary>
    Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.Devices.Computer
    Private ReadOnly s_User As New Global.Microsoft.VisualBasic.ApplicationServices.User

    Friend ReadOnly Property Application As Application
      Get
        ' The cast expects the running WPF application to be this program's Application class; any
        ' other type throws InvalidCastException.
        Return CType(Global.System.Windows.Application.Current, Application)
      End Get
    End Property

    Friend ReadOnly Property Computer As Global.Microsoft.VisualBasic.Devices.Computer
      Get
        Return s_Computer
      End Get
    End Property

    Friend ReadOnly Property User As Global.Microsoft.VisualBasic.ApplicationServices.User
      Get
        Return s_User
      End Get
    End Property

  End Module

End Namespace
