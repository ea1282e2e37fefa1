' Stand-in for GaldeLio.MyriadDatabaseCore6: the ways a notification is sent.
Namespace Notifications
  Public Enum ChannelTypeEnum
    Email
    Pushover
  End Enum
End Namespace
