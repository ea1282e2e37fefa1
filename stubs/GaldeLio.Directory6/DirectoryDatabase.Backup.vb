' Stand-in for GaldeLio.Directory6's directory database: the open call the Playout Backup makes, which
' opens the directory and signs in the current OS user.
Partial Public Class DirectoryDatabase
  Public Async Function OpenDatabaseAsync() As Task(Of Boolean)
    Return Await OpenDefaultDatabaseAsync(True, True) AndAlso Await SignInWindowsUserAsync()
  End Function
End Class
