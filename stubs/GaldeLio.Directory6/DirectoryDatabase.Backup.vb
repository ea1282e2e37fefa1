' Stand-in for GaldeLio.Directory6's directory database (the sign-in server can't be had).
Partial Public Class DirectoryDatabase
  Public Property IsOpen As Boolean

  Public Function CloseDatabaseAsync(wait As Boolean) As Task
    IsOpen = False
    Return Task.CompletedTask
  End Function
End Class
