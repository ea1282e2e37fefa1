' Stand-in for the Myriad database's LocationInfo (the GaldeLio library can't be had): one station
' (playout location) or program registration as the database replacement stores it in Locations.json.
Partial Public Class LocationInfo

  Public Enum SoftwareTypeEnum
    MyriadPlayout
    MyriadMediaEngine
    AutoImporter
  End Enum

  Public Property LocationId As Integer
  Public Property LocationName As String
  Public Property SoftwareType As SoftwareTypeEnum
  Public Property ShowInRemote As Boolean
  Public Property NetworkAddress As String
  Public Property ProfileName As String
  Public Property Version As String

  ''' <summary>The address a client should use to reach the location's playout.</summary>
  Public Function GetSuggestedNetworkConnectionAddress() As String
    Return NetworkAddress
  End Function

End Class
