' Stand-in for GaldeLio.Common6.UI's TopMostMessageBox: a message box above every other window.
Partial Public Class TopMostMessageBox
  Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButton, icon As MessageBoxImage, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
    Dim host As New Window With {.Topmost = True, .ShowInTaskbar = False, .WindowStyle = WindowStyle.None, .Width = 0, .Height = 0, .Left = -100, .Top = -100}
    host.Show()
    Try
      Return MessageBox.Show(host, text, caption, buttons, icon, defaultResult)
    Finally
      host.Close()
    End Try
  End Function
End Class
