' Stand-in for GaldeLio.Common6.UI's TelerikMethods (GaldeLio library): the theme in use; the
' stand-in controls have the standard light look at scale 1.

''' <summary>Dark theme window background (only called while IsDarkTheme is on).</summary>
Partial Public Class BackgroundColourManager

  Public Shared Sub HookWindowForBackground(window As System.Windows.Window)
    window.Background = System.Windows.Media.Brushes.DimGray
  End Sub

End Class
