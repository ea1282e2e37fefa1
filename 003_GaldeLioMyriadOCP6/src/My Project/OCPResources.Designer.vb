'------------------------------------------------------------------------------
' Strongly typed access to OCPResources.resx (the form the resource generator writes).
'------------------------------------------------------------------------------
Namespace My.Resources

    Friend Module OCPResources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.MyriadOCP6.OCPResources", GetType(OCPResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property AddAlternateStringText() As String
            Get
                Return ResourceManager.GetString("AddAlternateStringText", Culture)
            End Get
        End Property

        Friend ReadOnly Property AddConnectionToPlayoutPromptText() As String
            Get
                Return ResourceManager.GetString("AddConnectionToPlayoutPromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property AlreadyAnOCPConnectionConfiguredErrorText() As String
            Get
                Return ResourceManager.GetString("AlreadyAnOCPConnectionConfiguredErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property AreYouSureCreateFirewallExceptionsForMyriadOCPPromptText() As String
            Get
                Return ResourceManager.GetString("AreYouSureCreateFirewallExceptionsForMyriadOCPPromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionAddedReOpenStationRequiredText() As String
            Get
                Return ResourceManager.GetString("ConnectionAddedReOpenStationRequiredText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionUpdatedReopenStationOnMyriadPlayoutComputerText() As String
            Get
                Return ResourceManager.GetString("ConnectionUpdatedReopenStationOnMyriadPlayoutComputerText", Culture)
            End Get
        End Property

        Friend ReadOnly Property CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText() As String
            Get
                Return ResourceManager.GetString("CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property DeletingTheOutputErrorText() As String
            Get
                Return ResourceManager.GetString("DeletingTheOutputErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property EnterStringToAddToAlternateStringsText() As String
            Get
                Return ResourceManager.GetString("EnterStringToAddToAlternateStringsText", Culture)
            End Get
        End Property

        Friend ReadOnly Property NotAddedAnyFilesToOutputDoYouWantToContinuePromptText() As String
            Get
                Return ResourceManager.GetString("NotAddedAnyFilesToOutputDoYouWantToContinuePromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property NowPlayingInfoNotFoundText() As String
            Get
                Return ResourceManager.GetString("NowPlayingInfoNotFoundText", Culture)
            End Get
        End Property

        Friend ReadOnly Property OutputCannotBeReplicatedInfo1Text() As String
            Get
                Return ResourceManager.GetString("OutputCannotBeReplicatedInfo1Text", Culture)
            End Get
        End Property

        Friend ReadOnly Property OutputCannotBeReplicatedInfo2Text() As String
            Get
                Return ResourceManager.GetString("OutputCannotBeReplicatedInfo2Text", Culture)
            End Get
        End Property

        Friend ReadOnly Property OutputCannotBeReplicatedInfo3Text() As String
            Get
                Return ResourceManager.GetString("OutputCannotBeReplicatedInfo3Text", Culture)
            End Get
        End Property

        Friend ReadOnly Property RESMustBeRunningV671OrHigherToEnableOCPReplicationErrorText() As String
            Get
                Return ResourceManager.GetString("RESMustBeRunningV671OrHigherToEnableOCPReplicationErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingLocalOCPStationOutputsEllipsisText() As String
            Get
                Return ResourceManager.GetString("ReadingLocalOCPStationOutputsEllipsisText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingRemoteOCPStationOutputsEllipsisText() As String
            Get
                Return ResourceManager.GetString("ReadingRemoteOCPStationOutputsEllipsisText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ReadingTheOutputSettingsErrorText() As String
            Get
                Return ResourceManager.GetString("ReadingTheOutputSettingsErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property RemoveThisOutputPromptText() As String
            Get
                Return ResourceManager.GetString("RemoveThisOutputPromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property RestartMyriadOCPForFirewallChangesPromptText() As String
            Get
                Return ResourceManager.GetString("RestartMyriadOCPForFirewallChangesPromptText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SavingOutputSettingsToFileErrorText() As String
            Get
                Return ResourceManager.GetString("SavingOutputSettingsToFileErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SavingTheFileSettingsText() As String
            Get
                Return ResourceManager.GetString("SavingTheFileSettingsText", Culture)
            End Get
        End Property

        Friend ReadOnly Property SavingTheOutputSettingsErrorText() As String
            Get
                Return ResourceManager.GetString("SavingTheOutputSettingsErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property StandardModeOverrideParenthesesText() As String
            Get
                Return ResourceManager.GetString("StandardModeOverrideParenthesesText", Culture)
            End Get
        End Property

        Friend ReadOnly Property StationHasNoAnOCPStationEnablerCodeErrorText() As String
            Get
                Return ResourceManager.GetString("StationHasNoAnOCPStationEnablerCodeErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property StationNotFoundErrorText() As String
            Get
                Return ResourceManager.GetString("StationNotFoundErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property UserDoesNotHavePermissionToSynchroniseDataErrorText() As String
            Get
                Return ResourceManager.GetString("UserDoesNotHavePermissionToSynchroniseDataErrorText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ValueOutputsDownloadedFromRemoteSystemText() As String
            Get
                Return ResourceManager.GetString("ValueOutputsDownloadedFromRemoteSystemText", Culture)
            End Get
        End Property

        Friend ReadOnly Property ValueOutputsWereUploadedToRemoteSystemText() As String
            Get
                Return ResourceManager.GetString("ValueOutputsWereUploadedToRemoteSystemText", Culture)
            End Get
        End Property

        Friend ReadOnly Property WritingOCPOutputValueText() As String
            Get
                Return ResourceManager.GetString("WritingOCPOutputValueText", Culture)
            End Get
        End Property

        Friend ReadOnly Property YouCanOnlyReplicateOcpOutputsViaConnectionToRESProfileBasedConnectionsAreNotSupportedText() As String
            Get
                Return ResourceManager.GetString("YouCanOnlyReplicateOcpOutputsViaConnectionToRESProfileBasedConnectionsAreNotSupportedText", Culture)
            End Get
        End Property

        Friend ReadOnly Property YouMayNeedToRestartMyriadOCPForAnyChangesToTakeEffectText() As String
            Get
                Return ResourceManager.GetString("YouMayNeedToRestartMyriadOCPForAnyChangesToTakeEffectText", Culture)
            End Get
        End Property

    End Module

End Namespace
