' Stand-in for GaldeLio.Directory6's DirectoryDatabase (the directory/sign-in server can't be had):
' it signs in the current operating system user.
Partial Public Class DirectoryDatabase

  Public ReadOnly Property CurrentUser As String = Environment.UserName

End Class
