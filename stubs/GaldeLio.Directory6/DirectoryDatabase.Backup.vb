' Stand-in for GaldeLio.Directory6's directory database (the sign-in server can't be had): it
' signs in the current OS user and holds no directory data.
Partial Public Class DirectoryDatabase
  Public Property IsOpen As Boolean
  Public Property UserName As String

  Public Function OpenDatabaseAsync() As Task(Of Boolean)
    UserName = Environment.UserName
    IsOpen = True
    Return Task.FromResult(True)
  End Function

  Public Function CloseDatabaseAsync(wait As Boolean) As Task
    IsOpen = False
    Return Task.CompletedTask
  End Function
End Class
