' Stand-in for the Remote Edit Server's user management: the directory's contacts window; security
' group permissions are held by the directory server, which is not available.
Imports GaldeLio.MyriadDatabaseCore6

Public Class UserManagement

  Public Shared Property MyriadDatabase As MyriadDatabase

  Public Shared Function OpenUserManagementAsync(owner As Window) As Task
    Dim win As New Directory6.UI.ContactCollectionUi.ContactCollectionWindow(Directory6.DirectoryDatabase.Current) With {.Owner = owner}
    win.Show()
    Return Task.CompletedTask
  End Function

  Public Shared Function EditSecurityGroupPermissionsAsync(owner As Window) As Task(Of Boolean)
    MessageBox.Show(owner, "Security group permissions are held by the directory server, which is not available.", GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    Return Task.FromResult(False)
  End Function

End Class
