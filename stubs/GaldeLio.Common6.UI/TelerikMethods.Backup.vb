' Stand-in for GaldeLio.Common6.UI's theme helpers: only the standard (light) theme is here.
Partial Public Class TelerikMethods
  Public Shared ReadOnly Property Current As New TelerikMethods
  Public ReadOnly Property IsDarkTheme As Boolean = False
End Class

Partial Public Module BackgroundColourManager
  ''' <summary>Dark-theme backgrounds are not part of this build; the window is left as it is.</summary>
  Public Sub HookWindowForBackground(window As System.Windows.Window)
  End Sub
End Module
