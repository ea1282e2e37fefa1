' Stand-in for GaldeLio.MyriadSyncCore6: one queued media item and what the backup does with it.
Public Class MediaTransportFile
  Public Sub New(mediaId As Integer)
    Me.MediaId = mediaId
  End Sub

  ''' <summary>The transport file's name on a destination, e.g. "1234.zip".</summary>
  Public Shared Function FilenameFor(mediaId As Integer) As String
    Return $"{mediaId}.zip"
  End Function

  Public ReadOnly Property MediaId As Integer
  Public ReadOnly Property Filename As String
    Get
      Return FilenameFor(MediaId)
    End Get
  End Property
  Public Property State As SyncDbRowStateEnum
  Public Property Action As PlayoutBackupActionEnum
  ''' <summary>True while the row is queued for the step that resolves its action.</summary>
  Public ReadOnly Property IsPreProcessed As Boolean
    Get
      Return State = SyncDbRowStateEnum.None
    End Get
  End Property
  Public Property LocalExists As Boolean
  Public Property LocalModifiedUtc As Date?
  Public Property LocalDeletedUtc As Date?
  Public Property CloudId As String
  Public Property CloudExists As Boolean
  Public Property CloudModifiedUtc As Date?
  Public Property CloudDeletedUtc As Date?
  Public Property DelayUntilUtc As Date?
  Public Property UploadAttemptCount As Integer
  Public Property ImportFailCount As Integer
  Public Property TempFile As String
  Public Property ExportTransportFile As Boolean
End Class
