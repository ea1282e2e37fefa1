' Stand-in for GaldeLio.Common6.UI's TelerikMethods (GaldeLio library): the theme in use; the
' stand-in controls have the standard light look at scale 1.

Partial Public Class TelerikMethods

  Public Shared ReadOnly Property Current As New TelerikMethods

  Public ReadOnly Property IsDarkTheme As Boolean = False
  Public ReadOnly Property Scale As Double = 1.0

End Class
