' Stand-in for GaldeLio.Common6.UI's database picker: lists the databases (folders) of the database
' replacement under the connection's data folder; when editing is allowed a new name creates one.

Partial Public Class SelectDatabaseParams
  Public Property AllowEditing As Boolean
  Public Property SelectedDatabase As String
End Class
