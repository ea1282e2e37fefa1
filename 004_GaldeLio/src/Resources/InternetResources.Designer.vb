Namespace My.Resources
  ''' <summary>The strongly typed texts of InternetResources.resx.</summary>
  Friend Class InternetResources
    Private Shared s_resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
      Get
        If s_resourceMan Is Nothing Then s_resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.My.Resources.InternetResources", GetType(InternetResources).Assembly)
        Return s_resourceMan
      End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property AuthenticatingWithDropboxErrorText() As String
      Get
        Return ResourceManager.GetString("AuthenticatingWithDropboxErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NotificationsInvalidEmailAddressesForValueText() As String
      Get
        Return ResourceManager.GetString("NotificationsInvalidEmailAddressesForValueText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NotificationsRecipientsMustStartWithText() As String
      Get
        Return ResourceManager.GetString("NotificationsRecipientsMustStartWithText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property NotificationsTwitterRecipientsAreNoLongerSupportedText() As String
      Get
        Return ResourceManager.GetString("NotificationsTwitterRecipientsAreNoLongerSupportedText", Culture)
      End Get
    End Property
  End Class
End Namespace
