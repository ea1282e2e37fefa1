' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP and common strings (the library's resources can't be had): the texts the programs read (English).
Namespace My.Resources

  Partial Public Class OCPResources
    Public Shared ReadOnly Property CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText As String = "Could not read the security permissions from the remote database. {0}"
    Public Shared ReadOnly Property UserDoesNotHavePermissionToSynchroniseDataErrorText As String = "The user does not have permission to synchronise data."
    Public Shared ReadOnly Property AddAlternateStringText As String = "Add alternate string"
    Public Shared ReadOnly Property EnterStringToAddToAlternateStringsText As String = "Enter the string to add to the alternate strings"
    Public Shared ReadOnly Property SavingTheOutputSettingsErrorText As String = "Saving the output settings"
    Public Shared ReadOnly Property SelectSettingsFileText As String = "Select the settings file"
    Public Shared ReadOnly Property TheSettingsFileIsMalformedText As String = "The settings file is malformed."
    Public Shared ReadOnly Property OutputTypeNotSupportedText As String = "The output type is not supported."
    Public Shared ReadOnly Property LoadingTheOutputSettingsFileErrorText As String = "Loading the output settings file {0}"
    Public Shared ReadOnly Property OutputNotSupportedWithStandardLicenseText As String = "The {0} output is not available with a standard licence.{1}A pro licence is needed for it."
    Public Shared ReadOnly Property OpeningTempFileToShowTagsErrorText As String = "Opening {0} to show the tags"
    Public Shared ReadOnly Property ThisWindowWillCloseInText As String = "This window will close in {0} seconds"
    Public Shared ReadOnly Property IpSerialOutputSettingsWindowTitle As String = "IP/Serial output settings"
    Public Shared ReadOnly Property OutputSettingsWindowInstructionsText As String = "Enter the settings of the output, then press OK to save them."
    Public Shared ReadOnly Property RemoveAlternateStringContextMenuText As String = "Remove alternate string"
    Public Shared ReadOnly Property NotSelectedAnyLegacyOutputsToImportErrorText As String = "You have not selected any outputs to import."
    Public Shared ReadOnly Property SavingTheLegacyOutputErrorText As String = "Saving the imported output"
    Public Shared ReadOnly Property ChangeDatabaseMyriadOCPIsUsingPromptText As String = "Change the database Myriad OCP is using?{0}The stations of this profile are removed from OCP."
    Public Shared ReadOnly Property MayNeedToRestartMyriadOCPToChooseNewDatabaseText As String = "Restart Myriad OCP to choose the new database."
    Public Shared ReadOnly Property OCPIsRunningTaskbarText As String = "Myriad OCP is still running here."
    Public Shared ReadOnly Property RemoveStationFromOCPPromptText As String = "Remove the station {0} from Myriad OCP?"
  End Class

  Partial Public Class CommonResources
    Public Shared ReadOnly Property AddStringOptionText As String = "Add string"
    Public Shared ReadOnly Property AddFileOptionText As String = "Add file"
    Public Shared ReadOnly Property AlternateStringsLabel As String = "Alternate strings"
    Public Shared ReadOnly Property OkButtonText As String = "OK"
    Public Shared ReadOnly Property CancelButtonText As String = "Cancel"
  End Class

End Namespace
