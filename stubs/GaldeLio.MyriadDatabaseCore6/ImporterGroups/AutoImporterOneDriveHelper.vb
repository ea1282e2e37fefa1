' Stand-in for the AutoImporterOneDriveHelper (cloud sign-in can't be had here): it fails to sign in, so it can't list or download files.
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

Namespace ImporterGroups

  Public Class AutoImporterOneDriveHelper

    Public Function InitialiseAsync(group As ImporterGroup, appName As String, database As MyriadDatabase) As Task
      Return Task.FromException(New NotSupportedException("OneDrive sign-in is not available in this build."))
    End Function

    ''' <summary>The files in the folder (and its sub-folders when asked); never signed in here, so it fails.</summary>
    Public Function ListFilesAsync(folder As String, includeSubDirectories As Boolean) As Task(Of List(Of (FullName As String, Name As String, ModifiedUtc As Date)))
      Return Task.FromException(Of List(Of (FullName As String, Name As String, ModifiedUtc As Date)))(New InvalidOperationException("Not signed in to OneDrive."))
    End Function

    ''' <summary>Downloads the file at the remote path to the local file; never signed in here, so it fails.</summary>
    Public Function DownloadFileAsync(localFile As String, remotePath As String) As Task
      Return Task.FromException(New InvalidOperationException("Not signed in to OneDrive."))
    End Function

  End Class

End Namespace
