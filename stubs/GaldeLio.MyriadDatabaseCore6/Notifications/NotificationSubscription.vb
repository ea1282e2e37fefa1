' Stand-in for the database library's notification subscription of an importer group.
Namespace Notifications

  Public Class NotificationSubscription
    Public Property SubscriptionReference As Integer
    Public Property NotificationReference As Integer
  End Class

End Namespace
