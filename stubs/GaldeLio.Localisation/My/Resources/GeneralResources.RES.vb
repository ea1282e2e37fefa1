' Stand-in for GaldeLio.Localisation's GeneralResources strings (the library's resources can't be had): the texts the Remote Edit Server reads.
Namespace My.Resources

  Partial Public Class GeneralResources
    Public Shared ReadOnly Property SelectingProfileEllipsisText As String = "Selecting profile..."
    Public Shared ReadOnly Property ReadyFullStopText As String = "Ready."
    Public Shared ReadOnly Property ClosedFinalTidyupCompleteText As String = "Closed, final tidy-up complete."
    Public Shared ReadOnly Property CheckingTheUpdatesServerForAnyUpdatesForValueText As String = "Checking the updates server for any updates for {0}"
  End Class

End Namespace
