' Stand-ins for the Dropbox and OneDrive helpers (cloud sign-in can't be had here): they fail to sign in.
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

Namespace ImporterGroups

  Public Class DropboxHelper

    Public Function InitialiseAsync(settings As GroupSettings, appName As String, silent As Boolean, appKey As String, appSecret As String, includeSubDirectories As Boolean) As Task
      Return Task.FromException(New NotSupportedException("Dropbox sign-in is not available in this build."))
    End Function

  End Class

  Public Class AutoImporterOneDriveHelper

    Public Function InitialiseAsync(group As ImporterGroup, appName As String, database As MyriadDatabase) As Task
      Return Task.FromException(New NotSupportedException("OneDrive sign-in is not available in this build."))
    End Function

  End Class

End Namespace
