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

Partial Public Module DbCoreShared
  Public Sub NotificationSubscriberHelp(owner As Window)
    MessageBox.Show(owner, "Each notification type is sent to its recipients: e-mail addresses, or ""pushover:"" followed by a Pushover user ID, separated by commas.", "Notification subscribers", MessageBoxButton.OK, MessageBoxImage.Information)
  End Sub
End Module
