' Stand-in for the media engine's log entry (GaldeLio.MyriadMediaEngineCore6.AppLogItemStruct); it lives
' in the database stand-in because the importer groups it holds carry their own logs.
Namespace Global.GaldeLio.MyriadMediaEngineCore6

  Public Structure AppLogItemStruct

    Public Enum SourceTypeEnum
      General
      System
      Playlist
      Provider
    End Enum

    Public Sub New(sourceType As SourceTypeEnum, source As String, message As String)
      DateTimeUtc = Date.UtcNow
      Me.SourceType = sourceType
      Me.Source = source
      Me.Message = message
    End Sub

    Public Property DateTimeUtc As Date
    Public Property SourceType As SourceTypeEnum
    Public Property Source As String
    Public Property Message As String

    Public Overrides Function ToString() As String
      Return $"{DateTimeUtc.ToLocalTime:yyyy-MM-dd HH:mm:ss} {Source} {Message}"
    End Function

  End Structure

End Namespace
