' Stand-in for the media engine's log entry (GaldeLio.MyriadMediaEngineCore6.AppLogItemStruct).
Namespace Global.GaldeLio.MyriadMediaEngineCore6

  Public Structure AppLogItemStruct

    Public Enum SourceTypeEnum
      General
    End Enum

    Public Property DateTimeUtc As Date
    Public Property SourceType As SourceTypeEnum
    Public Property Source As String
    Public Property Message As String

  End Structure

End Namespace
