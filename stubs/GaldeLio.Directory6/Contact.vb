' Stand-in for GaldeLio.Directory6's Contact (the directory server can't be had): a directory user.
Partial Public Class Contact
  Public Property Reference As Integer
  Public Property LoginName As String
  Public Property DisplayName As String
  Public Property IsLoginEnabled As Boolean
  Public Property LoginDisableMFA As Boolean
  Public Property IsSystemAccount As Boolean

  ''' <summary>Copies this contact's directory fields into the target.</summary>
  Public Sub CloneInto(target As Contact)
    target.Reference = Reference
    target.LoginName = LoginName
    target.DisplayName = DisplayName
    target.IsLoginEnabled = IsLoginEnabled
    target.LoginDisableMFA = LoginDisableMFA
    target.IsSystemAccount = IsSystemAccount
  End Sub
End Class
