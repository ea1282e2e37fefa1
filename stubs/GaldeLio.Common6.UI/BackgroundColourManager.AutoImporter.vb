' Stand-in for GaldeLio.Common6.UI's dark-theme background hook (only used with the dark theme,
' which the stand-in theme never reports).
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class BackgroundColourManager

  Public Shared Sub HookWindowForBackground(window As Window)
    window.Background = SystemColors.WindowBrush
  End Sub

End Class
