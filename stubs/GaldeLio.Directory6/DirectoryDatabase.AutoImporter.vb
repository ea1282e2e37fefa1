' Stand-in for GaldeLio's directory (sign-in) database: the members the AutoImporter calls.
Partial Public Class DirectoryDatabase
End Class
