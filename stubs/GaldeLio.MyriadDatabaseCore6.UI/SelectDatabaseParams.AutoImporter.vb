' Stand-in for the database library's SelectDatabaseParams: the members the AutoImporter calls.
Imports System.IO
Imports System.Windows
Imports GaldeLio.Common6.UI

Partial Public Class SelectDatabaseParams
  Public Property SelectedDatabase As String
  Public Property AllowEditing As Boolean
End Class
