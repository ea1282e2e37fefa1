' Stand-in for GaldeLio.MyriadMediaEngineCore6's log item (the GaldeLio library can't be had): one line of an application log.
Public Structure AppLogItemStruct

  Public Enum SourceTypeEnum
    System
    Playlist
  End Enum

  Public Property Time As Date
  Public Property SourceType As SourceTypeEnum
  Public Property Source As String
  Public Property Text As String

End Structure
