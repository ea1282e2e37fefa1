' Stand-in for the directory (sign-in) library's DirectoryUser: the members the AutoImporter calls.
Imports GaldeLio.Common6

Partial Public Class DirectoryUser
  Public Property Reference As Integer
  Public Property Name As String
End Class
