' Stand-in for GaldeLio.Common6's Databases helpers (the GaldeLio library can't be had): a database is a folder under the data source.
Imports System.Globalization
Imports System.Reflection

Partial Public Class Databases

  ''' <summary>A database of the replacement is a folder under the connection's data folder.</summary>
  Public Shared Function CheckDatabaseExistsAsync(connectionString As String, databaseName As String, silentMode As Boolean) As Task(Of Boolean)
    Return Task.FromResult(Not String.IsNullOrWhiteSpace(databaseName) AndAlso IO.Directory.Exists(GetDatabaseFolder(connectionString, databaseName)))
  End Function

  Public Shared Function GetDatabaseFolder(connectionString As String, databaseName As String) As String
    Return IO.Path.Combine(SqlConnectionSettings.GetDataFolder(connectionString), databaseName)
  End Function

End Class
