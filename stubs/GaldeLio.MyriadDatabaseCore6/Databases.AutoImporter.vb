' Stand-in for the database library's database list: a database is a folder under the folder the
' connection string names.
Imports System.IO

Partial Public Class Databases

  Public Shared Function CheckDatabaseExistsAsync(connectionString As String, databaseName As String, silent As Boolean) As Task(Of Boolean)
    Return Task.FromResult(databaseName > "" AndAlso Directory.Exists(Path.Combine(connectionString, databaseName)))
  End Function

End Class
