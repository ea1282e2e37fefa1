' Stand-in for GaldeLio.MyriadDatabaseCore6's DatabaseResources strings (the library's resources can't be had): the texts the Remote Edit Server reads.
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
  End Class

End Namespace
