' Stand-in for MyriadRES6.Core's RESStringResources strings (the library's resources can't be had): the texts the Remote Edit Server reads.
Namespace My.Resources

  Partial Public Class RESStringResources
    Public Shared ReadOnly Property PreviewFileCreationInProgressNoCloseWindowText As String = "Preview file creation is in progress.{0}The window cannot be closed until it has finished or been stopped."
    Public Shared ReadOnly Property PreSeedAudioCacheTitleText As String = "Pre-seed audio cache"
    Public Shared ReadOnly Property OnePreviewWasCreatedText As String = "1 preview was created."
    Public Shared ReadOnly Property PreviewsWereCreatedWithCountText As String = "{0} previews were created."
    Public Shared ReadOnly Property OnePreviewFileAlreadyExistsAndIsUpToDateText As String = "1 preview file already exists and is up to date."
    Public Shared ReadOnly Property PreviewFilesAlreadyExistAndAreUpToDateWithCountText As String = "{0} preview files already exist and are up to date."
    Public Shared ReadOnly Property NoPlayoutLocationsEnabledForRemoteAccessText As String = "No playout locations are enabled for remote access."
    Public Shared ReadOnly Property SelectedLocationsCouldNotBeFoundText As String = "The selected location could not be found."
  End Class

End Namespace
