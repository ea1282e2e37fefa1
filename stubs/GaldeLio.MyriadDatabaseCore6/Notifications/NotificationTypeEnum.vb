' Stand-in for GaldeLio.MyriadDatabaseCore6: the kinds of notification. Whole thousands are the
' groups; the thousand gives the class (see Subscription.GetNotificationClassForType).
Namespace Notifications
  Public Enum NotificationTypeEnum
    None = 0
    StationStop = 1000
    DataServiceStation = 2000
    NotificationForStation = 3000
    PlayoutBackup = 5000
    PlayoutBackupError = 5001
    PlayoutBackupAuthenticationError = 5002
  End Enum
End Namespace
