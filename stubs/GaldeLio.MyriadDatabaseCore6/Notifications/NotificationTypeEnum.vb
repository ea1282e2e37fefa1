' Stand-in for GaldeLio.MyriadDatabaseCore6: the kinds of notification.
Namespace Notifications
  Public Enum NotificationTypeEnum
    PlayoutBackupError
    PlayoutBackupAuthenticationError
  End Enum
End Namespace
