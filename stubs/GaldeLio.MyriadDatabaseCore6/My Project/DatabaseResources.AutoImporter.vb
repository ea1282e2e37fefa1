' Stand-in for the database library's database resources: the strings the AutoImporter shows (English).
Namespace My.Resources

  Partial Public Class DatabaseResources
    Public Shared ReadOnly Property LoadingSharedSettingsEllipsisText As String = "Loading shared settings..."
    Public Shared ReadOnly Property OpeningTheDirectoryDatabaseErrorText As String = "opening the directory database"
    Public Shared ReadOnly Property CheckingForDatabaseEllipsisText As String = "Checking for database..."
    Public Shared ReadOnly Property CheckingCommandLineDatabaseExistsEllipsisText As String = "Checking the command line database '{0}' exists..."
    Public Shared ReadOnly Property CheckingDatabaseInSettingsExistsEllipsisText As String = "Checking the database '{0}' in the settings exists..."
    Public Shared ReadOnly Property AskingUserToSelectDatabaseEllipsisText As String = "Asking the user to select a database..."
    Public Shared ReadOnly Property OpeningDatabaseValueEllipsisText As String = "Opening database '{0}'..."
    Public Shared ReadOnly Property MediaWallMenuText As String = "Media Wall"
    Public Shared ReadOnly Property ConnectingToRemoteStationEllipsisText As String = "Connecting to the remote station..."
    Public Shared ReadOnly Property OpeningRemoteStationEllipsisText As String = "Opening the remote station..."
    Public Shared ReadOnly Property CommunicatingWithTheRemoteStationErrorText As String = "communicating with the remote station"
    Public Shared ReadOnly Property FileLocationsCouldNotBeSavedText As String = "The file locations could not be saved."
    Public Shared ReadOnly Property ToolsSharedSettingsCouldNotBeSavedText As String = "The tools shared settings could not be saved."
  End Class

End Namespace
