' Stand-in for GaldeLio.MyriadDatabaseCore6's Facebook page reference of a station (Myriad database).
Namespace OCP.SocialMedia

  Public Class FacebookPageDescriptor
  End Class

End Namespace
