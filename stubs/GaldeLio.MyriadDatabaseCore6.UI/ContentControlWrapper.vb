' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's settings pages (Myriad database UI library): edits
' the profile's file locations and, when given, a program's settings object (its InitialDatabase
' and MinimiseToSystemTray), inside a ContentControlWrapper.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class ContentControlWrapper
  Inherits ContentControl
  Public Property usage As String
End Class
