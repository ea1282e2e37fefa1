' Stand-in for GaldeLio.MyriadDatabaseCore6's database: the notification store the Playout Backup uses.
Partial Public Class MyriadDatabase
  Public ReadOnly Property NotificationManager As New Notifications.NotificationManager(Me)
End Class
