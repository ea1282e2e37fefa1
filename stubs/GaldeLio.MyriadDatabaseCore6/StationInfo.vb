' Stand-in for GaldeLio.MyriadDatabaseCore6's StationInfo (Myriad database): a station's record.
Partial Public Class StationInfo

  Public Enum StationTypeEnum
    All
    Station
    Str_Station
    Broadcast
    OutsourceBroadcast
  End Enum

  Public Property StationId As Integer
  Public Property StationName As String = ""
  Public Property StationType As StationTypeEnum
  Public Property IsEnabled As Boolean = True
  Public Property BRApiKey As String = ""

  Public Overrides Function ToString() As String
    Return $"{StationId} - {StationName}"
  End Function

End Class
