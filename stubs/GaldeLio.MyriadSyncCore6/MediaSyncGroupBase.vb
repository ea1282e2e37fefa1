Imports GaldeLio.MyriadDatabaseCore6
Imports Newtonsoft.Json
' Stand-in for GaldeLio.MyriadSyncCore6's media sync groups: which media items a backup covers.
' Initialise arms a watch on the media store that tells the callback once about changed items.
Public MustInherit Class MediaSyncGroupBase
  Private _callback As IMediaSyncGroupCallback
  Private _timer As Threading.Timer
  Private _changedSinceUtc As Date?

  Public Property GUID As Guid = Guid.NewGuid
  <JsonIgnore> Public MustOverride ReadOnly Property SyncItemType As SyncItemTypesEnum
  <JsonIgnore> Public MustOverride ReadOnly Property Description As String
  <JsonIgnore> Public Property MyriadDatabase As MyriadDatabase
  <JsonIgnore> Public ReadOnly Property IsInitialised As Boolean
    Get
      Return _callback IsNot Nothing
    End Get
  End Property

  ''' <summary>Whether the item belongs to this group (its record may be marked deleted).</summary>
  Public MustOverride Function ContainsMediaId(mediaId As Integer) As Boolean

  Public Function IsMediaIdForThisSyncGroup(mediaId As Integer) As Boolean
    Return ContainsMediaId(mediaId)
  End Function

  Public Sub Initialise(callback As IMediaSyncGroupCallback)
    If _changedSinceUtc Is Nothing Then _changedSinceUtc = Date.UtcNow
    _callback = callback
    _timer?.Dispose()
    _timer = New Threading.Timer(AddressOf CheckForChanges, Nothing, 2000, 2000)
  End Sub

  Public Sub [Stop]()
    _timer?.Dispose()
    _timer = Nothing
    _callback = Nothing
  End Sub

  Private Sub CheckForChanges(state As Object)
    Dim callback = _callback
    If callback Is Nothing OrElse Not ReadItems(True).Any Then Return
    _timer?.Dispose()
    _timer = Nothing
    callback.OnMyriadMediaChanged(Me)
  End Sub

  Private Function ReadItems(changedOnly As Boolean) As List(Of MediaItem)
    Dim since = If(changedOnly, _changedSinceUtc.GetValueOrDefault(Date.MinValue), Date.MinValue)
    Return MyriadDatabase.Media.ReadItemsChangedSince(since).Where(Function(m) Not m.IsDeleted AndAlso ContainsMediaId(m.MediaId)).ToList
  End Function

  ''' <summary>All the group's items, or those changed since the last call.</summary>
  Public Function GetMediaItemsAsync(Optional changedOnly As Boolean = True) As Task(Of List(Of MediaItemModifiedInfo))
    Dim items = ReadItems(changedOnly)
    If changedOnly AndAlso items.Any Then _changedSinceUtc = items.Max(Function(m) m.LastModifiedDateTime.Value)
    Return Task.FromResult(items.Select(Function(m) New MediaItemModifiedInfo With {.MediaId = m.MediaId, .LastModifiedUtc = m.LastModifiedDateTime.Value}).ToList)
  End Function
End Class

Public Class MediaSyncGroupMediaRange
  Inherits MediaSyncGroupBase
  Public Property MediaStartID As Integer = 1
  Public Property MediaEndID As Integer = 99999999

  Public Overrides ReadOnly Property SyncItemType As SyncItemTypesEnum = SyncItemTypesEnum.MediaIdRange
  Public Overrides ReadOnly Property Description As String
    Get
      Return $"Media IDs {MediaStartID} to {MediaEndID}"
    End Get
  End Property

  Public Overrides Function ContainsMediaId(mediaId As Integer) As Boolean
    Return mediaId >= MediaStartID AndAlso mediaId <= MediaEndID
  End Function
End Class

Public Class MediaSyncGroupMediaType
  Inherits MediaSyncGroupBase
  Public Property MediaItemType As MyriadCore6.MediaItemTypes

  Public Overrides ReadOnly Property SyncItemType As SyncItemTypesEnum = SyncItemTypesEnum.MediaType
  Public Overrides ReadOnly Property Description As String
    Get
      Return $"Media type {MediaItemType}"
    End Get
  End Property

  Public Overrides Function ContainsMediaId(mediaId As Integer) As Boolean
    Dim item = MyriadDatabase?.Media.ReadItem(mediaId, True)
    Return item IsNot Nothing AndAlso item.ItemType = MediaItemType
  End Function
End Class
