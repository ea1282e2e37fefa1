' Stand-in for the database library's database selection window: offers the databases (folders)
' under the connection string's folder; with editing allowed a new name creates that database.
Imports System.IO
Imports System.Windows
Imports GaldeLio.Common6.UI

Partial Public Class SelectDatabaseWindow
  Inherits Window

  Public Shared Shadows Function Show(owner As Window, connectionString As String, databaseType As DatabaseDescription.DatabaseTypeEnum, title As String, params As SelectDatabaseParams) As String
    Dim names = If(Directory.Exists(connectionString), Directory.GetDirectories(connectionString).Select(AddressOf Path.GetFileName).ToList(), New List(Of String))
    Dim name = PromptWindow.Ask(owner, title, "Database:", names, params?.SelectedDatabase, params IsNot Nothing AndAlso params.AllowEditing)
    If name = "" Then Return ""
    If Not names.Contains(name) Then Directory.CreateDirectory(Path.Combine(connectionString, name))
    If params IsNot Nothing Then params.SelectedDatabase = name
    Return name
  End Function

End Class
