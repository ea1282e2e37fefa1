Namespace My.Resources
  ''' <summary>The strongly typed texts of BackupResources.resx.</summary>
  Friend Class BackupResources
    Private Shared s_resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
      Get
        If s_resourceMan Is Nothing Then s_resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.My.Resources.BackupResources", GetType(BackupResources).Assembly)
        Return s_resourceMan
      End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ABrowserWillNowOpenAtTheOneDriveSignInPageOnceSignInIsCompleteReturnToThisApplicationText() As String
      Get
        Return ResourceManager.GetString("ABrowserWillNowOpenAtTheOneDriveSignInPageOnceSignInIsCompleteReturnToThisApplicationText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property AreYouSureYouWantToCloseBackupNoBackingUpWillOccurPromptText() As String
      Get
        Return ResourceManager.GetString("AreYouSureYouWantToCloseBackupNoBackingUpWillOccurPromptText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property AuthenticatedButCouldNotBeSavedToTheMyriadPlayoutBackupSettingsErrorColonText() As String
      Get
        Return ResourceManager.GetString("AuthenticatedButCouldNotBeSavedToTheMyriadPlayoutBackupSettingsErrorColonText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property AuthenticatingWithOneDriveErrorText() As String
      Get
        Return ResourceManager.GetString("AuthenticatingWithOneDriveErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property BackingUpMediaValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("BackingUpMediaValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CannotAddAnotherBackupDestinationOfTypeErrorText() As String
      Get
        Return ResourceManager.GetString("CannotAddAnotherBackupDestinationOfTypeErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CannotEditBackupSettingsWhileRunningTurnOffMediaBackupFirstText() As String
      Get
        Return ResourceManager.GetString("CannotEditBackupSettingsWhileRunningTurnOffMediaBackupFirstText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CannotEditMediaBackupWhileRunningTurnOffMediaBackupFirstText() As String
      Get
        Return ResourceManager.GetString("CannotEditMediaBackupWhileRunningTurnOffMediaBackupFirstText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CannotHaveMultipleItemsOfSameMediaItemTypeErrorText() As String
      Get
        Return ResourceManager.GetString("CannotHaveMultipleItemsOfSameMediaItemTypeErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CannotRestoreMediaWhileRunningTurnOffMediaBackupFirstText() As String
      Get
        Return ResourceManager.GetString("CannotRestoreMediaWhileRunningTurnOffMediaBackupFirstText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CheckingDeletedMediaValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("CheckingDeletedMediaValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CheckingMediaValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("CheckingMediaValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CouldNotBackupNotAuthenticatedErrorText() As String
      Get
        Return ResourceManager.GetString("CouldNotBackupNotAuthenticatedErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CouldNotConnectToMyriadDatabaseNameText() As String
      Get
        Return ResourceManager.GetString("CouldNotConnectToMyriadDatabaseNameText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property CreatingATaskToBackupTheFileErrorText() As String
      Get
        Return ResourceManager.GetString("CreatingATaskToBackupTheFileErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property DeletionOfMediaCancelledNewMediaToBackupText() As String
      Get
        Return ResourceManager.GetString("DeletionOfMediaCancelledNewMediaToBackupText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property DestWithCommaText() As String
      Get
        Return ResourceManager.GetString("DestWithCommaText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorBackingUpItemToValueText() As String
      Get
        Return ResourceManager.GetString("ErrorBackingUpItemToValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorConnectingToDestinationText() As String
      Get
        Return ResourceManager.GetString("ErrorConnectingToDestinationText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorDeletingFromErrorText() As String
      Get
        Return ResourceManager.GetString("ErrorDeletingFromErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorExportingTransportFileMediaIdText() As String
      Get
        Return ResourceManager.GetString("ErrorExportingTransportFileMediaIdText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorListingFolderValueText() As String
      Get
        Return ResourceManager.GetString("ErrorListingFolderValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorReadingLocalMediaErrorText() As String
      Get
        Return ResourceManager.GetString("ErrorReadingLocalMediaErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ErrorVerifyingAccessToValueText() As String
      Get
        Return ResourceManager.GetString("ErrorVerifyingAccessToValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ExportingMediaValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("ExportingMediaValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property FailedToCheckForDeletedItemsValueText() As String
      Get
        Return ResourceManager.GetString("FailedToCheckForDeletedItemsValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property FinishedFullBackupCheckText() As String
      Get
        Return ResourceManager.GetString("FinishedFullBackupCheckText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property FoundMediaItemsOnValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("FoundMediaItemsOnValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaIdUpToDateInCacheText() As String
      Get
        Return ResourceManager.GetString("MediaIdUpToDateInCacheText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaItemBackedUpToValueText() As String
      Get
        Return ResourceManager.GetString("MediaItemBackedUpToValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaItemBackupAbortedText() As String
      Get
        Return ResourceManager.GetString("MediaItemBackupAbortedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaItemDeletedFromValueText() As String
      Get
        Return ResourceManager.GetString("MediaItemDeletedFromValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaItemQueuedForDeletionAfterValueText() As String
      Get
        Return ResourceManager.GetString("MediaItemQueuedForDeletionAfterValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MediaItemQueuedForUploadAfterText() As String
      Get
        Return ResourceManager.GetString("MediaItemQueuedForUploadAfterText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MustLoginToAuthenticateBackupDestinationErrorText() As String
      Get
        Return ResourceManager.GetString("MustLoginToAuthenticateBackupDestinationErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MustSpecifyTheFTPServerToBackupToText() As String
      Get
        Return ResourceManager.GetString("MustSpecifyTheFTPServerToBackupToText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MyriadPlayoutBackupIsRunningInTheBackgroundText() As String
      Get
        Return ResourceManager.GetString("MyriadPlayoutBackupIsRunningInTheBackgroundText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NoBackupDestinationsConfiguredText() As String
      Get
        Return ResourceManager.GetString("NoBackupDestinationsConfiguredText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NoConnectedBackupDestinationsText() As String
      Get
        Return ResourceManager.GetString("NoConnectedBackupDestinationsText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NoMediaWillBeBackedUpText() As String
      Get
        Return ResourceManager.GetString("NoMediaWillBeBackedUpText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NowCredentialCheckFailedText() As String
      Get
        Return ResourceManager.GetString("NowCredentialCheckFailedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property OpenMyriadPlayoutBackupText() As String
      Get
        Return ResourceManager.GetString("OpenMyriadPlayoutBackupText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property OperationMayTakeTimeToCompleteBackingUpManyMediaItemsText() As String
      Get
        Return ResourceManager.GetString("OperationMayTakeTimeToCompleteBackingUpManyMediaItemsText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property PlayoutBackupStartedText() As String
      Get
        Return ResourceManager.GetString("PlayoutBackupStartedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property PlayoutBackupStoppedText() As String
      Get
        Return ResourceManager.GetString("PlayoutBackupStoppedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property PreviouslyDeletedItemHasNewContentText() As String
      Get
        Return ResourceManager.GetString("PreviouslyDeletedItemHasNewContentText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ReadingDeletedMediaEllipsisText() As String
      Get
        Return ResourceManager.GetString("ReadingDeletedMediaEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ReadingDeletedMediaValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("ReadingDeletedMediaValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ReadingLocalDeletedMediaEllipsisText() As String
      Get
        Return ResourceManager.GetString("ReadingLocalDeletedMediaEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ReadingRemoteItemsOnValueEllipsisText() As String
      Get
        Return ResourceManager.GetString("ReadingRemoteItemsOnValueEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ResolveThisErrorAndSignInAgainText() As String
      Get
        Return ResourceManager.GetString("ResolveThisErrorAndSignInAgainText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property RevokingDropboxCredentialsErrorText() As String
      Get
        Return ResourceManager.GetString("RevokingDropboxCredentialsErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property SavingTheBackupDestinationErrorText() As String
      Get
        Return ResourceManager.GetString("SavingTheBackupDestinationErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property SourceWithCommaText() As String
      Get
        Return ResourceManager.GetString("SourceWithCommaText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StartedFullBackupCheckText() As String
      Get
        Return ResourceManager.GetString("StartedFullBackupCheckText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StartingOperationForMediaItemText() As String
      Get
        Return ResourceManager.GetString("StartingOperationForMediaItemText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StatusFailedWithCommaText() As String
      Get
        Return ResourceManager.GetString("StatusFailedWithCommaText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StatusOKWithCommaText() As String
      Get
        Return ResourceManager.GetString("StatusOKWithCommaText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property SyncingMediaEllipsisText() As String
      Get
        Return ResourceManager.GetString("SyncingMediaEllipsisText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property TimeAuthenticationErrorText() As String
      Get
        Return ResourceManager.GetString("TimeAuthenticationErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property TimeErrorMessageText() As String
      Get
        Return ResourceManager.GetString("TimeErrorMessageText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property YouCannotHaveOverlappingMediaIdRangesErrorText() As String
      Get
        Return ResourceManager.GetString("YouCannotHaveOverlappingMediaIdRangesErrorText", Culture)
      End Get
    End Property
  End Class
End Namespace
