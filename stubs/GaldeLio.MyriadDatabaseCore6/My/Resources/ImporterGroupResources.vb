' Stand-in for the database library's importer group resources: the strings the AutoImporter shows (English).
Namespace My.Resources

  Partial Public Class ImporterGroupResources
    Public Shared ReadOnly Property AutoImporterFeatureIsNotEnabledInfo1Text As String = "The AutoImporter feature is not enabled for any station in this database."
    Public Shared ReadOnly Property AutoImporterFeatureIsNotEnabledInfo2Text As String = "An enabler code with the AutoImporter feature is needed to use the AutoImporter."
    Public Shared ReadOnly Property AutoImporterFeatureIsNotEnabledInfo3Text As String = "The database will be asked for again at the next start."
    Public Shared ReadOnly Property AutoImporterIsRunningTaskbarText As String = "The AutoImporter is still running. Double-click or right-click the icon to open it."
    Public Shared ReadOnly Property GroupNameDuplicateParenthesesText As String = "{0} (Duplicate)"
    Public Shared ReadOnly Property GroupNotFoundInDatabaseMayHaveBeenDeletedErrorText As String = "The group was not found in the database, it may have been deleted."
    Public Shared ReadOnly Property PreparingTheSettingsToBeEditedErrorText As String = "preparing the settings to be edited"
    Public Shared ReadOnly Property DeleteImporterGroupPromptText As String = "Delete the importer group '{0}'?"
    Public Shared ReadOnly Property ImporterGroupStillActiveDefinitelyDeletePromptText As String = "The importer group '{0}' is still active. Definitely delete it?"
    Public Shared ReadOnly Property DoYouWantToExportLoginNameAndPasswordPromptText As String = "Do you want to export the login name and password?"
    Public Shared ReadOnly Property DoYouWantToExportWebServiceAccountDetailsPromptText As String = "Do you want to export the web service account details?"
    Public Shared ReadOnly Property ExportAutoImporterGroupText As String = "Export AutoImporter group"
    Public Shared ReadOnly Property ExportAutoImporterConfigurationFileText As String = "Export AutoImporter configuration file"
    Public Shared ReadOnly Property DisplayingTheSaveAsDialogWindowToExportTheAutoImporterConfigErrorText As String = "displaying the Save As window to export the AutoImporter configuration"
    Public Shared ReadOnly Property MayNeedToRestartTheAutoImporterText As String = "You may need to restart the AutoImporter for all changes to take effect."
    Public Shared ReadOnly Property ChangeWhichMyriadDatabaseAutoImporterIsUsingPromptText As String = "Change which Myriad database the AutoImporter is using?{0}{0}The database is chosen at the next start."
    Public Shared ReadOnly Property NeedToRestartAutoImporterToChooseDatabaseText As String = "Restart the AutoImporter to choose the database."
    Public Shared ReadOnly Property MyGroupText As String = "My group"
    Public Shared ReadOnly Property ValueImporterGroupsWereUploadedToRemoteSystemText As String = "{0} importer groups were uploaded to the remote system."
    Public Shared ReadOnly Property ValueImporterGroupsWereDownloadedFromRemoteSystemText As String = "{0} importer groups were downloaded from the remote system."
    Public Shared ReadOnly Property CanOnlyReplicateAutoImporterGroupsViaRESProfileConnectionsNotSupportedText As String = "AutoImporter groups can only be replicated through a Remote Edit Server connection; profile connections are not supported."
    Public Shared ReadOnly Property RESMustBeRunningV671OrHigherToEnableAutoImporterReplicationText As String = "The Remote Edit Server must be running v6.7.1 or higher to replicate AutoImporter groups (it is running {0})."
    Public Shared ReadOnly Property ReadingRemoteImporterGroupsEllipsisText As String = "Reading remote importer groups..."
    Public Shared ReadOnly Property ReadingLocalImporterGroupsEllipsisText As String = "Reading local importer groups..."
    Public Shared ReadOnly Property WritingImporterGroupValueText As String = "Writing importer group '{0}'..."
  End Class

End Namespace
