' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's notification channel settings control: it lists
' the notification manager's channels (the real editor can't be had).
Imports System.Windows
Namespace Settings
  Partial Public Class NotificationManagerSettingsControl
    Inherits Controls.ListBox

    Public Shared ReadOnly NotificationManagerProperty As DependencyProperty = DependencyProperty.Register(NameOf(NotificationManager), GetType(Global.GaldeLio.MyriadDatabaseCore6.Notifications.NotificationManager), GetType(NotificationManagerSettingsControl), New PropertyMetadata(Nothing, Sub(d, e) CType(d, NotificationManagerSettingsControl).ItemsSource = CType(e.NewValue, Global.GaldeLio.MyriadDatabaseCore6.Notifications.NotificationManager)?.Storage.ReadChannelsAsync(Nothing, False).Result))

    Public Property NotificationManager As Global.GaldeLio.MyriadDatabaseCore6.Notifications.NotificationManager
      Get
        Return CType(GetValue(NotificationManagerProperty), Global.GaldeLio.MyriadDatabaseCore6.Notifications.NotificationManager)
      End Get
      Set(value As Global.GaldeLio.MyriadDatabaseCore6.Notifications.NotificationManager)
        SetValue(NotificationManagerProperty, value)
      End Set
    End Property
  End Class
End Namespace
