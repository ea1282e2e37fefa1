' Stand-in for GaldeLio.Common6.UI's TopMostMessageBox: a message box above every window.
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class TopMostMessageBox

  Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButton, image As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult
    Dim owner As New Window With {.Topmost = True, .WindowStyle = WindowStyle.None, .ShowInTaskbar = False, .Width = 0, .Height = 0, .Left = -10000}
    owner.Show()
    Try
      Return MessageBox.Show(owner, text, caption, buttons, image, defaultResult)
    Finally
      owner.Close()
    End Try
  End Function

End Class
