' Stand-in for GaldeLio.MyriadMediaEngineCore6: one line of the application log.
Public Structure AppLogItemStruct
  Public Enum SourceTypeEnum
    General
    Provider
  End Enum

  Public Property DateTimeUtc As Date
  Public Property SourceType As SourceTypeEnum
  Public Property SourceName As String
  Public Property Message As String

  Public Sub New(sourceType As SourceTypeEnum, sourceName As String, message As String)
    Me.DateTimeUtc = Date.UtcNow
    Me.SourceType = sourceType
    Me.SourceName = sourceName
    Me.Message = message
  End Sub

  Public Overrides Function ToString() As String
    Return $"{DateTimeUtc.ToLocalTime:yyyy-MM-dd HH:mm:ss} {SourceName} {Message}"
  End Function
End Structure
