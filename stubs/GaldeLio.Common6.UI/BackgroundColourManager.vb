' Stand-in for GaldeLio.Common6.UI's BackgroundColourManager: gives a window the dark theme background.
Imports System.Windows.Media

Partial Public Class BackgroundColourManager
  Public Shared Sub HookWindowForBackground(win As Window)
    win.Background = New SolidColorBrush(Color.FromRgb(&H25, &H25, &H26))
  End Sub
End Class
