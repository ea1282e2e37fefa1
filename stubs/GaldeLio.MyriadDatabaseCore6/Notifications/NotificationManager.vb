' Stand-in for GaldeLio.MyriadDatabaseCore6's notification manager: nothing is sent (no mail or
' push service here); each triggered notification is recorded in Triggered and appended to
' Notifications.log in the database folder.
Namespace Notifications
  Partial Public Class NotificationParams
    Public Property Title As String
    Public Property FallbackInformation As String
  End Class

  Partial Public Class SendNotificationResult
    Public Property FailOrExceptionMessage As String
  End Class

  Partial Public Class NotificationManager
    Private ReadOnly _database As MyriadDatabase
    Public ReadOnly Property Triggered As New List(Of KeyValuePair(Of NotificationTypeEnum, NotificationParams))
    Public ReadOnly Property Storage As Storage

    Public Sub New(database As MyriadDatabase)
      _database = database
      Storage = New Storage(database)
    End Sub

    Public Function TriggerNotificationAsync(notifyType As NotificationTypeEnum, reference As Object, params As NotificationParams) As Task
      SyncLock Triggered
        Triggered.Add(New KeyValuePair(Of NotificationTypeEnum, NotificationParams)(notifyType, params))
        If _database.DatabaseFolder IsNot Nothing Then
          IO.File.AppendAllText(IO.Path.Combine(_database.DatabaseFolder, "Notifications.log"), $"{Date.UtcNow:o} {notifyType} {params?.Title}: {params?.FallbackInformation}{vbLf}")
        End If
      End SyncLock
      Return Task.CompletedTask
    End Function

    Public Function SendNotificationAsync(notifyType As NotificationTypeEnum, reference As Object, params As NotificationParams) As Task(Of SendNotificationResult)
      Return Task.FromResult(New SendNotificationResult With {.FailOrExceptionMessage = "No notification service is available in this build."})
    End Function
  End Class
End Namespace
