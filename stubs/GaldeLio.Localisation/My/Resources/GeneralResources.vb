' Stand-in for GaldeLio.Localisation's GeneralResources strings (the library's resources can't be had): the texts the programs read.
Namespace My.Resources

  Partial Public Class GeneralResources
    Public Shared ReadOnly Property SelectingProfileEllipsisText As String = "Selecting profile..."
    Public Shared ReadOnly Property ReadyFullStopText As String = "Ready."
    Public Shared ReadOnly Property ClosedFinalTidyupCompleteText As String = "Closed, final tidy-up complete."
    Public Shared ReadOnly Property CheckingTheUpdatesServerForAnyUpdatesForValueText As String = "Checking the updates server for any updates for {0}"
    Public Shared ReadOnly Property LoadingSecurityDirectoryEllipsisText As String = "Loading security directory..."
    Public Shared ReadOnly Property GettingRegisteringLocationIdEllipsisText As String = "Getting/registering location id..."
    Public Shared ReadOnly Property CloseApplicationPromptText As String = "Are you sure you want to close {0}?"
    Public Shared ReadOnly Property SelectAFileToImportColonText As String = "Select a file to import:"
    Public Shared ReadOnly Property ConnectedLoggingInEllipsisText As String = "Connected, logging in..."
  End Class

End Namespace
