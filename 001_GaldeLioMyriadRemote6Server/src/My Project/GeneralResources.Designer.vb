Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class GeneralResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GaldeLio.MyriadRemote6.Server.GeneralResources", GetType(GeneralResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property CloseApplicationPromptText() As String
            Get
                Return ResourceManager.GetString("CloseApplicationPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTunnelAppServiceToolToInstallServiceText() As String
            Get
                Return ResourceManager.GetString("RunningTunnelAppServiceToolToInstallServiceText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property About0Text() As String
            Get
                Return ResourceManager.GetString("About0Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Version0V1Text() As String
            Get
                Return ResourceManager.GetString("Version0V1Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Built0Text() As String
            Get
                Return ResourceManager.GetString("Built0Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileNotFoundText() As String
            Get
                Return ResourceManager.GetString("FileNotFoundText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelectedDatabaseColonText() As String
            Get
                Return ResourceManager.GetString("SelectedDatabaseColonText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
