' Stand-in for GaldeLio.MyriadSyncCore6: the state of a queued transport-file row.
Public Enum SyncDbRowStateEnum
  None
  [New]
  Processing
  PostProcessing
  PostProcessed
  Processed
  Completed
  Canceled
  Ready
  Unchecked
End Enum
