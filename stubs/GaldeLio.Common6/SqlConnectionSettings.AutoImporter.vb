' Stand-in for GaldeLio's SQL connection settings. The database stand-in keeps its databases as
' folders, so the connection string is the folder that holds them.
Partial Public Class SqlConnectionSettings

  Public Property ConnectionString As String

  Public Sub New(connectionString As String)
    Me.ConnectionString = connectionString
  End Sub

End Class
