' Stand-in for GaldeLio.Common6.UI's database picker: lists the databases (folders) of the database
' replacement under the connection's data folder; when editing is allowed a new name creates one.

Partial Public Class SelectDatabaseWindow
  ''' <summary>The chosen database's name, "" when cancelled or when it doesn't exist and can't be created.</summary>
  Public Shared Function Show(owner As Window, connectionString As String, databaseType As DatabaseDescription.DatabaseTypeEnum, title As String, params As SelectDatabaseParams) As String
    Dim folder = SqlConnectionSettings.GetDataFolder(connectionString)
    Dim names = If(IO.Directory.Exists(folder), IO.Directory.GetDirectories(folder).Select(Function(d) IO.Path.GetFileName(d)), Enumerable.Empty(Of String)())
    Dim allowEditing = params IsNot Nothing AndAlso params.AllowEditing
    Dim name = DialogBuilder.PickName(owner, title, names, params?.SelectedDatabase, allowEditing)
    If name = "" Then Return ""
    Dim dbFolder = Databases.GetDatabaseFolder(connectionString, name)
    If Not IO.Directory.Exists(dbFolder) Then
      If Not allowEditing Then Return ""
      Try
        IO.Directory.CreateDirectory(dbFolder)
      Catch ex As Exception
        ReportError($"Creating database {name}", ex, False)
        Return ""
      End Try
    End If
    If params IsNot Nothing Then params.SelectedDatabase = name
    Return name
  End Function
End Class
