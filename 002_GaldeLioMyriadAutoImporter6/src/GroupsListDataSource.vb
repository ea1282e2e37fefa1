Imports System.Collections.ObjectModel
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

''' <summary>The importer groups MainWindow's list shows: the engine's groups.</summary>
Public Class GroupsListDataSource

  Public Shared ReadOnly Property [Default] As New GroupsListDataSource

  Public ReadOnly Property ItemList As New ObservableCollection(Of ImporterGroup)

End Class
