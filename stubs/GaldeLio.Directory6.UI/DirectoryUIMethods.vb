' Stand-in for GaldeLio.Directory6.UI's sign-in and directory windows (the directory server can't be
' had): sign-in takes the current OS user, the history window lists the directory's events, and the
' directory settings say that they are held by the directory server, which isn't available.
Imports System.Windows.Controls

Partial Public Class DirectoryUIMethods

  Public Shared Async Function LoginAsync(db As DirectoryDatabase, owner As Window, silentMode As Boolean, loginName As String, autoLogin As Boolean) As Task(Of Boolean)
    If db Is Nothing Then Return False
    Return Await db.SignInWindowsUserAsync()
  End Function

  Public Shared Function ShowManageContactOTPAsync(db As DirectoryDatabase, owner As Window, reference As Integer) As Task
    MessageBox.Show(owner, "One-time PINs are managed by the directory server, which is not available.", GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    Return Task.CompletedTask
  End Function

  Public Shared Function ShowHistoryWindowAsync(db As DirectoryDatabase, owner As Window) As Task
    Dim win As New Window With {.Title = "User history", .Owner = owner, .Width = 500, .Height = 400, .WindowStartupLocation = WindowStartupLocation.CenterOwner,
                                .Content = New ListBox With {.ItemsSource = If(db?.History, New List(Of String))}}
    win.ShowDialog()
    Return Task.CompletedTask
  End Function

  Public Shared Function ShowSettingsAsync(db As DirectoryDatabase, owner As Window, editSecurityGroupPermissions As Func(Of Window, Task(Of Boolean))) As Task
    MessageBox.Show(owner, "Directory settings are held by the directory server, which is not available.", GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    Return Task.CompletedTask
  End Function

End Class
