' Stand-in for GaldeLio.Localisation's InternetResources texts (English only): those the Playout Backup reads.
Namespace My.Resources
  Partial Public Class InternetResources
    Public Shared ReadOnly Property EmailAddressToSendTestNotificationToPromptText As String = "Email address to send the test notification to:"
    Public Shared ReadOnly Property EnterPushoverAPIKeyPromptText As String = "Enter the Pushover API key:"
    Public Shared ReadOnly Property NotificationsInvalidEmailAddressesForValueText As String = "There are invalid email addresses for {0}."
    Public Shared ReadOnly Property NotificationsRecipientsMustBeValidPushoverAddressText As String = "The recipients for {0} must be valid Pushover addresses."
    Public Shared ReadOnly Property NotificationsTwitterRecipientsAreNoLongerSupportedText As String = "Twitter recipients are no longer supported."
    Public Shared ReadOnly Property SendTestNotificationText As String = "Send test notification"
    Public Shared ReadOnly Property TestNotificationFailedToSendText As String = "The test notification failed to send to:{1}{0}"
    Public Shared ReadOnly Property TestNotificationWasSentToText As String = "The test notification was sent to:{1}{0}"
    Public Shared ReadOnly Property WhatIsThePushoverUserIDPromptText As String = "What is the Pushover user ID?"
    Public Shared ReadOnly Property YouMustEnterARecipientToSentATestNotificationToText As String = "You must enter a recipient to send a test notification to."
  End Class
End Namespace
