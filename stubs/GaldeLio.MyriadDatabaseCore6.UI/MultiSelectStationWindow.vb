Imports System.Windows
' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's station chooser. This database stand-in has no
' station list for the Playout Backup, so it says so and returns Nothing (as if cancelled).
Partial Public Class MultiSelectStationWindow
  Public Class MultiSelectStationParams
    Public Property AnyStation As Boolean
    Public Property SelectedStationIds As New List(Of Integer)
  End Class

  Public Shared Function Show(owner As Window, database As MyriadDatabase, filter As Object, params As MultiSelectStationParams) As List(Of Integer)
    MessageBox.Show(owner, "No stations can be chosen in this build.", "Stations", MessageBoxButton.OK, MessageBoxImage.Information)
    Return Nothing
  End Function
End Class
