' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's reports (the report engine can't be had): each report
' is written as a text file to the temp folder and opened with the default viewer.
Imports GaldeLio.MyriadCore6.CoreClasses

Namespace Reports
  Friend Module ReportFile
    Friend Sub Open(name As String, lines As IEnumerable(Of String))
      Dim file = IO.Path.Combine(IO.Path.GetTempPath(), $"{name}-{Date.Now:yyyyMMdd-HHmmss}.txt")
      IO.File.WriteAllLines(file, lines)
      Process.Start(file)
    End Sub
  End Module
End Namespace
