' Stand-in for GaldeLio.MyriadDatabaseCore6's social media post (Myriad database): the message and networks.
Namespace SocialMedia

  Partial Public Class SocialMediaPostParams
    Public Property MessageToPost As String = ""
    Public Property PostToTwitter As Boolean?
    Public Property PostToFacebook As Boolean?
    Public Property PostToBluesky As Boolean?
    Public Property InAppNotification As Boolean?
  End Class

End Namespace
