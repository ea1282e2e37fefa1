' Stand-in for GaldeLio.Common6.UI's HelperWpf functions (GaldeLio library, can't be had): window
' and command helpers the OCP windows call.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace Global.HelperWpf

  ''' <summary>A message box shown over every other window.</summary>
  Partial Public Class TopMostMessageBox

    Public Shared Function Show(message As String, title As String, buttons As MessageBoxButton, image As MessageBoxImage, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
      Dim owner As New Window With {.Topmost = True, .ShowInTaskbar = False, .WindowStyle = WindowStyle.None, .Width = 0, .Height = 0, .Left = -10000}
      owner.Show()
      Try
        Return MessageBox.Show(owner, message, title, buttons, image, defaultResult)
      Finally
        owner.Close()
      End Try
    End Function

  End Class

End Namespace
