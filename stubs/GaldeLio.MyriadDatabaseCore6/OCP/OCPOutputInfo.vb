' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output record summary (Myriad database).
Namespace OCP

  Public Class OCPOutputInfo
    Public Property Reference As Integer
    Public Property StationId As Integer
    Public Property OutputType As OutputTypeEnum
    Public Property Name As String = ""
    Public Property Summary As String = ""
    Public Property LastModifiedUtc As Date
    Public Property Guid As Guid
  End Class

  Public Class WriteOcpOutputParams
    Public Property LastModifiedDateUtc As Date?
    Public Property Guid As Guid?
  End Class

End Namespace
