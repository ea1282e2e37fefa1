' Stand-in for GaldeLio.MyriadSyncCore6: what a media sync group calls back on its provider.
Public Interface IMediaSyncGroupCallback
  ReadOnly Property ProviderType As SyncProvidersEnum
  Function StartAsync() As Task
  Function ReadLocalDeletedMediaAsync(useLastSyncDate As Boolean, deletedAfterUtc As Date) As Task(Of List(Of MediaItemDeletedInfo))
  Sub OnMyriadMediaChanged(group As MediaSyncGroupBase)
End Interface
