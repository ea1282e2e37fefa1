' Stand-in for GaldeLio.Localisation's GeneralResources texts (English only): those the Playout Backup reads.
Namespace My.Resources
  Partial Public Class GeneralResources
    Public Shared ReadOnly Property ChannelDidNotSendAnyTestNotificationsText As String = "The channel did not send any test notifications."
    Public Shared ReadOnly Property ImportedValueText As String = "Imported '{0}'"
    Public Shared ReadOnly Property LoadedProfileValueText As String = "Loaded profile '{0}'"
    Public Shared ReadOnly Property TestMessageWasNotSentText As String = "The test message was not sent."
  End Class
End Namespace
