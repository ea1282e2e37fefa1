' Stand-in for the DropboxHelper (cloud sign-in can't be had here): it fails to sign in.
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

Namespace ImporterGroups

  Public Class DropboxHelper

    Public Function InitialiseAsync(settings As GroupSettings, appName As String, silent As Boolean, appKey As String, appSecret As String, includeSubDirectories As Boolean) As Task
      Return Task.FromException(New NotSupportedException("Dropbox sign-in is not available in this build."))
    End Function

  End Class

End Namespace
