' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's reports (the report engine can't be had): each report
' is written as a text file to the temp folder and opened with the default viewer.
Imports GaldeLio.MyriadCore6.CoreClasses

Namespace Reports
  Partial Public Class Station
    ''' <summary>The database's stations (locations) with their type and address.</summary>
    Public Shared Sub RunStationInformationReport(owner As Window, db As MyriadDatabase, silentMode As Boolean)
      Dim locs = db.ReadLocationInfosAsync(New MyriadDatabase.ReadLocationParams).Result
      Dim lines As New List(Of String) From {$"Station information: {db.DatabaseName}", ""}
      lines.AddRange(locs.Select(Function(l) $"{l.LocationId}{vbTab}{l.LocationName}{vbTab}{l.SoftwareType}{vbTab}{l.GetSuggestedNetworkConnectionAddress()}{vbTab}{If(l.ShowInRemote, "remote", "")}"))
      If locs.Count = 0 Then lines.Add("No stations.")
      ReportFile.Open("StationInformation", lines)
    End Sub
  End Class
End Namespace
