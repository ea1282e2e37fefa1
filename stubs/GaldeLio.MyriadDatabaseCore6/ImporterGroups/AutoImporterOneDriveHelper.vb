' Stand-in for the AutoImporterOneDriveHelper (cloud sign-in can't be had here): it fails to sign in.
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

Namespace ImporterGroups

  Public Class AutoImporterOneDriveHelper

    Public Function InitialiseAsync(group As ImporterGroup, appName As String, database As MyriadDatabase) As Task
      Return Task.FromException(New NotSupportedException("OneDrive sign-in is not available in this build."))
    End Function

  End Class

End Namespace
