' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's ContentControlWrapper (Myriad database UI library): the
' ContentControl that holds a settings page, with its usage name.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class ContentControlWrapper
  Inherits ContentControl
  Public Property usage As String
End Class
