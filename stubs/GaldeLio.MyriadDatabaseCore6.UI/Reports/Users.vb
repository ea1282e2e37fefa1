' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's reports (the report engine can't be had): each report
' is written as a text file to the temp folder and opened with the default viewer.
Imports GaldeLio.MyriadCore6.CoreClasses

Namespace Reports
  Partial Public Class Users
    ''' <summary>The directory's contacts.</summary>
    Public Shared Sub RunUsersSummaryReport(owner As Window, directoryDb As Directory6.DirectoryDatabase, silentMode As Boolean)
      Dim lines As New List(Of String) From {"Users summary", ""}
      lines.AddRange(directoryDb.Contacts.Select(Function(c) $"{c.LoginName}{vbTab}{c.DisplayName}{vbTab}{If(c.IsLoginEnabled, "login enabled", "")}"))
      ReportFile.Open("UsersSummary", lines)
    End Sub
  End Class
End Namespace
