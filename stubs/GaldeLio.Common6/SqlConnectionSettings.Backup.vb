' Stand-in for GaldeLio's SQL connection settings: the connection to one database of the database
' replacement is its folder.
Partial Public Class SqlConnectionSettings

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
    Dim folder = Databases.GetDatabaseFolder(ConnectionString, databaseName)
    If Not IO.Directory.Exists(folder) Then Throw New IO.DirectoryNotFoundException($"The database '{databaseName}' can't be found.")
    Return Task.FromResult(New FolderConnection(folder))
  End Function

End Class
