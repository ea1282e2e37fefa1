' Stand-in for GaldeLio.MyriadDatabaseCore6's Facebook page reference of a station (Myriad database).
Namespace OCP.SocialMedia

  Public Class FacebookPageDescriptor
    Public Property PageId As String = ""
    Public Property PageName As String = ""
  End Class

End Namespace
