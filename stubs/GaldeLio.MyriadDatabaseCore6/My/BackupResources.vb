' Stand-in for GaldeLio.MyriadDatabaseCore6's BackupResources texts (English only): those the Playout Backup reads.
Namespace My.Resources
  Partial Public Class BackupResources
    Public Shared ReadOnly Property AddFileSystemInfo1Text As String = "Media can be backed up to a local or network disk, an FTP server or a cloud account."
    Public Shared ReadOnly Property AddFileSystemInfo2Text As String = "Add each place to back up to as a destination."
    Public Shared ReadOnly Property AddFileSystemInfo3Text As String = "Each destination gets a copy of every media item in the backup."
    Public Shared ReadOnly Property AddFileSystemInfo4Text As String = "Destinations can be turned off without removing them."
    Public Shared ReadOnly Property CopyDatabaseBackupsToCloudAccountText As String = "Copy database backups to the backup destinations"
    Public Shared ReadOnly Property CouldNotCreateFolderOnValueText As String = "Could not create the folder '{0}' on {1}: {2}"
    Public Shared ReadOnly Property DeleteBackupDestinationPromptText As String = "Delete the backup destination {0}?{1}Backed-up files are not deleted."
    Public Shared ReadOnly Property FailedToCreateFolderErrorText As String = "Failed to create folders on {0}: {1}"
    Public Shared ReadOnly Property FailedToImportValueIntoMediaIdText As String = "Failed to import '{0}' into media {1}: {2}"
    Public Shared ReadOnly Property FinishedUploadingDatabaseBackupsText As String = "Finished uploading database backups"
    Public Shared ReadOnly Property NoMediaItemsHaveBeenSpecifiedText As String = "No media items have been specified."
    Public Shared ReadOnly Property NoNewerDatabaseBackupsText As String = "There are no newer database backups."
    Public Shared ReadOnly Property SelectAMyriadDatabaseToCreateBackupsFromText As String = "Select a Myriad database to create backups from."
    Public Shared ReadOnly Property SelectSourceFolderOfDatabaseBackupsText As String = "Select the source folder of the database backups"
    Public Shared ReadOnly Property SourceFolderForDatabaseBackupsNotFoundText As String = "The source folder for database backups '{0}' was not found."
    Public Shared ReadOnly Property StartedUploadingDatabaseBackupsText As String = "Started uploading database backups"
    Public Shared ReadOnly Property ToSyncDatabasesValidSourceFolderMustBeSpecifiedText As String = "To copy database backups, a valid source folder must be specified."
  End Class
End Namespace
