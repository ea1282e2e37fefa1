' Stand-in for the database library's replication resources: the strings the AutoImporter shows (English).
Namespace My.Resources

  Partial Public Class ReplicationResources
    Public Shared ReadOnly Property CouldNotConnectToRemoteAddressErrorText As String = "Could not connect to '{0}': {1}. {2}"
  End Class

End Namespace
