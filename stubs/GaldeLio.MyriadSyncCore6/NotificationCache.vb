Imports GaldeLio.MyriadDatabaseCore6.Notifications
' Stand-in for GaldeLio.MyriadSyncCore6: collects destination errors and hands them on as
' notifications at most once per interval. Suppressed exception types (exact type) and
' exceptions a predicate matches are not collected.
Public Class NotificationCache
  Public Class ErrorInfo
    Public Property DateTimeUtc As Date
    Public Property Exception As Exception
    Public Property FileSystem As FileSystem
    Public Property Filename As String
    Public Property IsAuth As Boolean
    Public Property FileSystemStopped As Boolean
  End Class

  Public Class NotifyInfo
    Public Property NotifyType As NotificationTypeEnum
    Public Property Params As NotificationParams
  End Class

  Private ReadOnly _suppressed As New List(Of Type)
  Private ReadOnly _predicates As New List(Of Func(Of Exception, Boolean))
  Private ReadOnly _errors As New List(Of ErrorInfo)
  Private _lastNotificationUtc As Date = Date.MinValue

  Public Sub SuppressExceptionType(exceptionType As Type, reserved As Object)
    _suppressed.Add(exceptionType)
  End Sub

  Public Sub AddPredicate(Of T As Exception)(exceptionType As Type, predicate As Func(Of T, Boolean))
    _predicates.Add(Function(ex) TypeOf ex Is T AndAlso predicate(DirectCast(ex, T)))
  End Sub

  Public Sub AddError(info As ErrorInfo)
    If info.Exception IsNot Nothing AndAlso (_suppressed.Contains(info.Exception.GetType) OrElse _predicates.Any(Function(p) p(info.Exception))) Then Return
    SyncLock _errors
      _errors.Add(info)
    End SyncLock
  End Sub

  Public Function GetNextNotificationParams(interval As TimeSpan) As List(Of NotifyInfo)
    SyncLock _errors
      If Not _errors.Any OrElse _lastNotificationUtc + interval > Date.UtcNow Then Return Nothing
      Return _errors.GroupBy(Function(e) e.IsAuth).Select(Function(g) New NotifyInfo With {
        .NotifyType = If(g.Key, NotificationTypeEnum.PlayoutBackupAuthenticationError, NotificationTypeEnum.PlayoutBackupError),
        .Params = New NotificationParams With {.Title = If(g.Key, "Playout Backup authentication error", "Playout Backup error"),
          .FallbackInformation = String.Join(vbCrLf, g.Select(Function(e) $"{e.DateTimeUtc.ToLocalTime} {e.FileSystem?.Name} ({e.FileSystem?.Settings?.InfoText}) {e.Filename}: {e.Exception?.Message}"))}}).ToList
    End SyncLock
  End Function

  Public Sub ClearErrorsAndSetLastNotificationDate()
    SyncLock _errors
      _errors.Clear()
      _lastNotificationUtc = Date.UtcNow
    End SyncLock
  End Sub
End Class
