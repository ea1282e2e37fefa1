' Event data that pairs a message text with a flag saying whether to show it.
Namespace MyriadPlayoutBackup6
Public Class SyncNotifyEventArgs
  Inherits EventArgs
  Public Property ShowNotification As Boolean
  Public Property Text As String
  Public Sub New(text As String, showNotification As Boolean)
    Me.Text = text
    Me.ShowNotification = showNotification
  End Sub
End Class
End Namespace
