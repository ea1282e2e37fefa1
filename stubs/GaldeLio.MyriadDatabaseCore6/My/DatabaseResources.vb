' Stand-in for GaldeLio.MyriadDatabaseCore6's DatabaseResources texts (English only): those the Playout Backup reads.
Namespace My.Resources
  Partial Public Class DatabaseResources
    Public Shared ReadOnly Property FailedToImportIntoMediaCouldNotDeleteExistingItemValueText As String = "Failed to import '{0}' into media {1}: the existing item could not be deleted."
    Public Shared ReadOnly Property ThisIsATestNotificationFromMyriadText As String = "This is a test notification from Myriad."
  End Class
End Namespace
