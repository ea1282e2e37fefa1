Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class RemoteResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GaldeLio.MyriadRemote6.Server.RemoteResources", GetType(RemoteResources).Assembly)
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

        Friend Shared ReadOnly Property MayNeedToRestartRESForFileLocationChangesToTakeEffectText() As String
            Get
                Return ResourceManager.GetString("MayNeedToRestartRESForFileLocationChangesToTakeEffectText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ReRunPortConfigurationProcessMayNeedToRestartRESPromptText() As String
            Get
                Return ResourceManager.GetString("ReRunPortConfigurationProcessMayNeedToRestartRESPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MayNeedToRestartRESBeforeUsersCanConnectText() As String
            Get
                Return ResourceManager.GetString("MayNeedToRestartRESBeforeUsersCanConnectText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CannotCloseThereAreValueActiveTasksText() As String
            Get
                Return ResourceManager.GetString("CannotCloseThereAreValueActiveTasksText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThereIs1UserConnectedCloseAppPromptText() As String
            Get
                Return ResourceManager.GetString("ThereIs1UserConnectedCloseAppPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ThereAreValueUserConnectedCloseAppPromptText() As String
            Get
                Return ResourceManager.GetString("ThereAreValueUserConnectedCloseAppPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServerIsRunningText() As String
            Get
                Return ResourceManager.GetString("ServerIsRunningText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTunnelAppServiceToolToStartServiceErrorText() As String
            Get
                Return ResourceManager.GetString("RunningTunnelAppServiceToolToStartServiceErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MyriadAnywhereServiceHasBeenInstalledText() As String
            Get
                Return ResourceManager.GetString("MyriadAnywhereServiceHasBeenInstalledText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RestartTunnelAppServicelTemporarilyCloseConnectionsPromptText() As String
            Get
                Return ResourceManager.GetString("RestartTunnelAppServicelTemporarilyCloseConnectionsPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MyriadAnywhereServiceHasBeenRestartedText() As String
            Get
                Return ResourceManager.GetString("MyriadAnywhereServiceHasBeenRestartedText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MyriadAnywhereServiceMayNotHaveRestartedTryForceOptionText() As String
            Get
                Return ResourceManager.GetString("MyriadAnywhereServiceMayNotHaveRestartedTryForceOptionText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTheTunnelAppServiceToolToRestartTheServiceErrorText() As String
            Get
                Return ResourceManager.GetString("RunningTheTunnelAppServiceToolToRestartTheServiceErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ForceRestartTunnelAppServiceCloseConnectionsPromptText() As String
            Get
                Return ResourceManager.GetString("ForceRestartTunnelAppServiceCloseConnectionsPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTheTunnelAppServiceToolToForceTheServiceToRestartErrorText() As String
            Get
                Return ResourceManager.GetString("RunningTheTunnelAppServiceToolToForceTheServiceToRestartErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UninstallTunnelAppServiceWillStopRemoteConnectionsPromptText() As String
            Get
                Return ResourceManager.GetString("UninstallTunnelAppServiceWillStopRemoteConnectionsPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTheTunnelAppServiceToolToStopTheServiceText() As String
            Get
                Return ResourceManager.GetString("RunningTheTunnelAppServiceToolToStopTheServiceText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RunningTheTunnelAppServiceToolToUninstallTheServiceText() As String
            Get
                Return ResourceManager.GetString("RunningTheTunnelAppServiceToolToUninstallTheServiceText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheMyriadAnywhereServiceHasBeenUninstalledText() As String
            Get
                Return ResourceManager.GetString("TheMyriadAnywhereServiceHasBeenUninstalledText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenWebBrowserNavigateToLocalhostPort6016Text() As String
            Get
                Return ResourceManager.GetString("OpenWebBrowserNavigateToLocalhostPort6016Text", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ForMoreInfoAboutMyriadAnywhereCloudVisitMyriadanywhereComText() As String
            Get
                Return ResourceManager.GetString("ForMoreInfoAboutMyriadAnywhereCloudVisitMyriadanywhereComText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LogoutOfMyriadRemoteEditServerPromptText() As String
            Get
                Return ResourceManager.GetString("LogoutOfMyriadRemoteEditServerPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenRESTAPIDocsViaHttpRESTAPITestingPortPromptText() As String
            Get
                Return ResourceManager.GetString("OpenRESTAPIDocsViaHttpRESTAPITestingPortPromptText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StereoToolKeyText() As String
            Get
                Return ResourceManager.GetString("StereoToolKeyText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelectStagingDirectoryText() As String
            Get
                Return ResourceManager.GetString("SelectStagingDirectoryText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MyriadAnywherePortNotWithinValidRangeText() As String
            Get
                Return ResourceManager.GetString("MyriadAnywherePortNotWithinValidRangeText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MyriadAnywherePortValueAlreadyInUseText() As String
            Get
                Return ResourceManager.GetString("MyriadAnywherePortValueAlreadyInUseText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MustSelectValidDatabaseToRestrictToText() As String
            Get
                Return ResourceManager.GetString("MustSelectValidDatabaseToRestrictToText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MustSelectAValidMyriadNewsDatabaseText() As String
            Get
                Return ResourceManager.GetString("MustSelectAValidMyriadNewsDatabaseText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheStagingDirectoryCannotBeEmptyText() As String
            Get
                Return ResourceManager.GetString("TheStagingDirectoryCannotBeEmptyText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StagingDirectoryMustBeAOnAFixedLocalDriveText() As String
            Get
                Return ResourceManager.GetString("StagingDirectoryMustBeAOnAFixedLocalDriveText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StagingDirectoryDriveValueIsNotReadyText() As String
            Get
                Return ResourceManager.GetString("StagingDirectoryDriveValueIsNotReadyText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NewStagingDirectoryNotEnoughFreeSpaceToMoveFilesErrorText() As String
            Get
                Return ResourceManager.GetString("NewStagingDirectoryNotEnoughFreeSpaceToMoveFilesErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MovingFilesToTheNewStagingDirectoryErrorText() As String
            Get
                Return ResourceManager.GetString("MovingFilesToTheNewStagingDirectoryErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ChangingTheStagingDirectoryErrorText() As String
            Get
                Return ResourceManager.GetString("ChangingTheStagingDirectoryErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CreatingTheStagingDirectoryErrorText() As String
            Get
                Return ResourceManager.GetString("CreatingTheStagingDirectoryErrorText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidPathText() As String
            Get
                Return ResourceManager.GetString("InvalidPathText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnabledVoiceLinkProcessingSoMustSelectExecutableText() As String
            Get
                Return ResourceManager.GetString("EnabledVoiceLinkProcessingSoMustSelectExecutableText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProcessingWithStereoToolMustBeCommandLineVersionParenthesesText() As String
            Get
                Return ResourceManager.GetString("ProcessingWithStereoToolMustBeCommandLineVersionParenthesesText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoiceLinkProcessingArgsMustContain1ToSpecifyInputText() As String
            Get
                Return ResourceManager.GetString("VoiceLinkProcessingArgsMustContain1ToSpecifyInputText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property VoiceLinkProcessingArgsMustContain2ToSpecifyOutputText() As String
            Get
                Return ResourceManager.GetString("VoiceLinkProcessingArgsMustContain2ToSpecifyOutputText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelectTheFileToRunText() As String
            Get
                Return ResourceManager.GetString("SelectTheFileToRunText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnectionStateChangedValueText() As String
            Get
                Return ResourceManager.GetString("ConnectionStateChangedValueText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AppVersionCouldNotBeReadFromMyriadPlayoutText() As String
            Get
                Return ResourceManager.GetString("AppVersionCouldNotBeReadFromMyriadPlayoutText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ApplicationVersionValueText() As String
            Get
                Return ResourceManager.GetString("ApplicationVersionValueText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RequestingTheApplicationVersionText() As String
            Get
                Return ResourceManager.GetString("RequestingTheApplicationVersionText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelectedLocationValueText() As String
            Get
                Return ResourceManager.GetString("SelectedLocationValueText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnectionResultValueText() As String
            Get
                Return ResourceManager.GetString("ConnectionResultValueText", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
