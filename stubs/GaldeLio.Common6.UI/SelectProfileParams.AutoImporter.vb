' Stand-in for GaldeLio's SelectProfileParams: the members the AutoImporter calls.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.IO

Partial Public Class SelectProfileParams
  Public Property SelectedProfileName As String
End Class
