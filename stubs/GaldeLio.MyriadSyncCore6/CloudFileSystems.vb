' Stand-in for GaldeLio.MyriadSyncCore6's OneDrive and Dropbox destinations: cloud sign-in can't
' be had here, so they stay unauthenticated and every operation fails saying so.
Public MustInherit Class CloudFileSystem
  Inherits FileSystem

  Protected Const NO_SIGN_IN As String = "Cloud sign-in is not available in this build."

  Public Overrides Function OpenAsync(settings As FileSystemSettings, backupSettings As PlayoutBackupSettings) As Task
    settings.IsAuthenticated = False
    Return MyBase.OpenAsync(settings, backupSettings)
  End Function

  Public Overrides Function VerifyAccessAsync() As Task
    Return Task.FromException(New UnauthorizedAccessException(NO_SIGN_IN))
  End Function

  Public Overrides Function AskForAuthentication(callback As Object) As Task(Of Boolean)
    Return Task.FromResult(False)
  End Function

  Public Function RefreshTokenAsync(Optional interactive As Boolean = False) As Task(Of Boolean)
    Return Task.FromResult(False)
  End Function

  Public Function SignInAsync(windowHandle As IntPtr) As Task(Of Boolean)
    Return Task.FromException(Of Boolean)(New UnauthorizedAccessException(NO_SIGN_IN))
  End Function

  Public Function RevokeTokenAsync() As Task
    Settings.IsAuthenticated = False
    Return Task.CompletedTask
  End Function

  Protected Overrides Function RunCoreAsync(operation As FileSystemOperation) As Task
    Return Task.FromException(New UnauthorizedAccessException(NO_SIGN_IN))
  End Function
End Class

Public Class OneDriveAppFileSystem
  Inherits CloudFileSystem

  Public Sub New()
    Name = "OneDrive"
  End Sub

  Public Sub New(settings As OneDriveAppFileSystemSettings, tokenCache As Object, interactive As Boolean)
    Me.New()
    Me.Settings = settings
  End Sub

  Public Overrides ReadOnly Property FileSystemType As FileSystemTypeEnum = FileSystemTypeEnum.OneDrive
End Class

Public Class DropboxBackupAppFileSystem
  Inherits CloudFileSystem

  Public Sub New()
    Name = "Dropbox"
  End Sub

  Public Sub New(settings As DropboxBackupAppFileSystemSettings)
    Me.New()
    Me.Settings = settings
  End Sub

  Public Overrides ReadOnly Property FileSystemType As FileSystemTypeEnum = FileSystemTypeEnum.Dropbox
End Class
