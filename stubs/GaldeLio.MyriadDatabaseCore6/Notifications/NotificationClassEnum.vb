' Stand-in for GaldeLio.MyriadDatabaseCore6: which program a notification type belongs to.
Namespace Notifications
  Public Enum NotificationClassEnum
    General = 0
    PlayoutBackup = 5
  End Enum
End Namespace
