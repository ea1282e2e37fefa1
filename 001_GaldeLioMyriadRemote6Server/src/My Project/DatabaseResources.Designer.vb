Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class DatabaseResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GaldeLio.MyriadRemote6.Server.DatabaseResources", GetType(DatabaseResources).Assembly)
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

        Friend Shared ReadOnly Property ChangeToCategorisationRestartPlayoutText() As String
            Get
                Return ResourceManager.GetString("ChangeToCategorisationRestartPlayoutText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WarningYouAreCurrentlyRunningOlderV5ReleaseMyriadAnywhereTunnelServiceNeedToUpgradeText() As String
            Get
                Return ResourceManager.GetString("WarningYouAreCurrentlyRunningOlderV5ReleaseMyriadAnywhereTunnelServiceNeedToUpgradeText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnterApiKeyForTunnelServiceExplanationText() As String
            Get
                Return ResourceManager.GetString("EnterApiKeyForTunnelServiceExplanationText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DoYouWantToBeTakenToYourOnlineBRAccountToLocateYourMyriadAnywhereApiKeyPromptText() As String
            Get
                Return ResourceManager.GetString("DoYouWantToBeTakenToYourOnlineBRAccountToLocateYourMyriadAnywhereApiKeyPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FromAnywhereCloudStatusPageYouCanSeeCurrentStatusByClickingOnManageAnywhereTunnelThenCopyApiKeyWindowsClipboardText() As String
            Get
                Return ResourceManager.GetString("FromAnywhereCloudStatusPageYouCanSeeCurrentStatusByClickingOnManageAnywhereTunnelThenCopyApiKeyWindowsClipboardText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SysAdminSetupExtraSecurityNeedOneTimePinText() As String
            Get
                Return ResourceManager.GetString("SysAdminSetupExtraSecurityNeedOneTimePinText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningOlderVersionOfWindowsText() As String
            Get
                Return ResourceManager.GetString("RunningOlderVersionOfWindowsText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DisplayingTheUserSummaryReportText() As String
            Get
                Return ResourceManager.GetString("DisplayingTheUserSummaryReportText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileLocationsCouldNotBeSavedText() As String
            Get
                Return ResourceManager.GetString("FileLocationsCouldNotBeSavedText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ToolsSharedSettingsCouldNotBeSavedText() As String
            Get
                Return ResourceManager.GetString("ToolsSharedSettingsCouldNotBeSavedText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
