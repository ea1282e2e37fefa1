' Stand-in for GaldeLio's SQL connection settings. The database stand-in keeps its databases as
' folders, so the connection string is the folder that holds them.
Partial Public Class SqlConnectionSettings

  Public Property ConnectionString As String

  Public Sub New(connectionString As String)
    Me.ConnectionString = connectionString
  End Sub

  Public Class FolderConnection
    Implements IDisposable
    Public ReadOnly Property Folder As String
    Public Sub New(folder As String)
      Me.Folder = folder
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class

  ''' <summary>Throws when the database's folder is not there.</summary>
  Public Function GetDatabaseConnectionAsync(databaseName As String, throwOnError As Boolean) As Task(Of FolderConnection)
    Dim folder = IO.Path.Combine(ConnectionString, databaseName)
    If Not IO.Directory.Exists(folder) Then Throw New IO.DirectoryNotFoundException($"The database '{databaseName}' can't be found.")
    Return Task.FromResult(New FolderConnection(folder))
  End Function

End Class
