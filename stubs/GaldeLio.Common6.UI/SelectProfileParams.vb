' Stand-in for GaldeLio.Common6.UI's profile picker: lists the profile folders and lets the user pick
' one or name a new one.

Partial Public Class SelectProfileParams
  Public Property SelectedProfileName As String
End Class
