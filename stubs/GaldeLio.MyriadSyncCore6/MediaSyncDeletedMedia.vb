Imports GaldeLio.MyriadDatabaseCore6
' Stand-in for GaldeLio.MyriadSyncCore6: reads the media items marked deleted in the media store.
Public Class MediaSyncDeletedMedia
  Private ReadOnly _database As MyriadDatabase
  Private _lastSyncDateUtc As Date = Date.MinValue

  Public Sub New(database As MyriadDatabase)
    _database = database
  End Sub

  ''' <summary>Items deleted after the date; with useLastSyncDate, after the first such read all those deleted
  ''' since the last one returned (or since the date last read from), so none falls between two reads.</summary>
  Public Function GetDeletedItemsAsync(useLastSyncDate As Boolean, deletedAfterUtc As Date) As Task(Of List(Of MediaItemDeletedInfo))
    If useLastSyncDate AndAlso _lastSyncDateUtc > Date.MinValue Then deletedAfterUtc = _lastSyncDateUtc
    Dim items = _database.Media.ReadItemsDeletedSince(deletedAfterUtc)
    If useLastSyncDate Then _lastSyncDateUtc = items.Select(Function(m) m.DeletedDateUtc.Value).DefaultIfEmpty(deletedAfterUtc).Max
    Return Task.FromResult(items.Select(Function(m) New MediaItemDeletedInfo With {.MediaId = m.MediaId, .DeletedDateUtc = m.DeletedDateUtc.Value}).ToList)
  End Function
End Class
