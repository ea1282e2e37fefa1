' Stand-in for GaldeLio.MyriadCore6's LocationInfo (the GaldeLio library can't be had): one station
' (playout location) as the database replacement stores it.
Namespace CoreClasses
  Partial Public Class LocationInfo

    Public Enum SoftwareTypeEnum
      MyriadPlayout
      MyriadMediaEngine
    End Enum

    Public Property LocationId As Integer
    Public Property LocationName As String
    Public Property SoftwareType As SoftwareTypeEnum
    Public Property ShowInRemote As Boolean
    Public Property NetworkAddress As String

    ''' <summary>The address a client should use to reach the location's playout.</summary>
    Public Function GetSuggestedNetworkConnectionAddress() As String
      Return NetworkAddress
    End Function

  End Class
End Namespace
