Imports GaldeLio.MyriadDatabaseCore6
' Stand-in for GaldeLio.MyriadSyncCore6: reads the media items marked deleted in the media store.
Public Class MediaSyncDeletedMedia
  Private ReadOnly _database As MyriadDatabase
  Private _lastSyncDateUtc As Date = Date.MinValue

  Public Sub New(database As MyriadDatabase)
    _database = database
  End Sub

  ''' <summary>Items deleted after the date; with useLastSyncDate, also only those not returned before.</summary>
  Public Function GetDeletedItemsAsync(useLastSyncDate As Boolean, deletedAfterUtc As Date) As Task(Of List(Of MediaItemDeletedInfo))
    If useLastSyncDate AndAlso _lastSyncDateUtc > deletedAfterUtc Then deletedAfterUtc = _lastSyncDateUtc
    Dim items = _database.Media.ReadItemsDeletedSince(deletedAfterUtc)
    If useLastSyncDate AndAlso items.Any Then _lastSyncDateUtc = items.Max(Function(m) m.DeletedDateUtc.Value)
    Return Task.FromResult(items.Select(Function(m) New MediaItemDeletedInfo With {.MediaId = m.MediaId, .DeletedDateUtc = m.DeletedDateUtc.Value}).ToList)
  End Function
End Class
