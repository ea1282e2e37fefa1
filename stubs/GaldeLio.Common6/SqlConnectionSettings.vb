' Stand-in for GaldeLio.Common6's SqlConnectionSettings (the GaldeLio library can't be had): the data folder that replaces the SQL server.
Imports System.Globalization
Imports System.Reflection

''' <summary>A SQL connection; in the database replacement its Data Source is the data folder.</summary>
Partial Public Class SqlConnectionSettings

  Public Sub New(connectionString As String)
    Me.ConnectionString = connectionString
  End Sub

  Public Property ConnectionString As String

  ''' <summary>The folder a connection string names ("Data Source=folder;..." or the folder itself).</summary>
  Public Shared Function GetDataFolder(connectionString As String) As String
    For Each part In If(connectionString, "").Split(";"c)
      Dim kv = part.Split({"="c}, 2)
      If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then Return kv(1).Trim()
    Next
    Return If(connectionString, "").Trim()
  End Function

End Class
