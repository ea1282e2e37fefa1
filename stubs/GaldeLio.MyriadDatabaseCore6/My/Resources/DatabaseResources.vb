' Stand-in for GaldeLio.MyriadDatabaseCore6's DatabaseResources strings (the library's resources can't be had): the texts the programs read.
Namespace My.Resources

  Partial Public Class DatabaseResources
    Public Shared ReadOnly Property OpeningTheDirectoryDatabaseErrorText As String = "Opening the directory database"
    Public Shared ReadOnly Property LoadingSharedSettingsEllipsisText As String = "Loading shared settings..."
    Public Shared ReadOnly Property CheckingDatabaseInSettingsExistsEllipsisText As String = "Checking that the database {0} exists..."
    Public Shared ReadOnly Property AskingUserToSelectDatabaseEllipsisText As String = "Asking the user to select a database..."
    Public Shared ReadOnly Property ThereIsNoMyriadDatabaseOpenWarningText As String = "There is no Myriad database open."
    Public Shared ReadOnly Property YouHaveNotEnteredAStartMediaIdWarningText As String = "You have not entered a start media ID."
    Public Shared ReadOnly Property TheEndMediaIdIsInvalidWarningText As String = "The end media ID is invalid."
    Public Shared ReadOnly Property EndMediaIdHigherThanMaxForCurrentDatabaseWarningText As String = "The end media ID is higher than the maximum ({0}) for the current database."
    Public Shared ReadOnly Property EndMediaIdLessThanStartMediaIdWarningText As String = "The end media ID is less than the start media ID."
    Public Shared ReadOnly Property NonVerifiedText As String = "<not verified>"
    Public Shared ReadOnly Property CheckingForDatabaseEllipsisText As String = "Checking for database..."
    Public Shared ReadOnly Property CheckingCommandLineDatabaseExistsEllipsisText As String = "Checking the command line database '{0}' exists..."
    Public Shared ReadOnly Property OpeningDatabaseValueEllipsisText As String = "Opening database '{0}'..."
    Public Shared ReadOnly Property MediaWallMenuText As String = "Media Wall"
    Public Shared ReadOnly Property ConnectingToRemoteStationEllipsisText As String = "Connecting to the remote station..."
    Public Shared ReadOnly Property OpeningRemoteStationEllipsisText As String = "Opening the remote station..."
    Public Shared ReadOnly Property CommunicatingWithTheRemoteStationErrorText As String = "communicating with the remote station"
    Public Shared ReadOnly Property FileLocationsCouldNotBeSavedText As String = "The file locations could not be saved."
    Public Shared ReadOnly Property ToolsSharedSettingsCouldNotBeSavedText As String = "The tools shared settings could not be saved."
    Public Shared ReadOnly Property FailedToImportIntoMediaCouldNotDeleteExistingItemValueText As String = "Failed to import '{0}' into media {1}: the existing item could not be deleted."
    Public Shared ReadOnly Property ThisIsATestNotificationFromMyriadText As String = "This is a test notification from Myriad."
  End Class

End Namespace
