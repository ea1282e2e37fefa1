' Stand-in for the database library's OCP resources: the strings the AutoImporter shows (English).
Namespace My.Resources

  Partial Public Class OCPResources
    Public Shared ReadOnly Property CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText As String = "Could not read the security permissions from the remote database. {0}"
    Public Shared ReadOnly Property UserDoesNotHavePermissionToSynchroniseDataErrorText As String = "The user does not have permission to synchronise data."
  End Class

End Namespace
