' Stand-in for GaldeLio.Common6.UI's HelperWpf functions (GaldeLio library, can't be had): window
' and command helpers the OCP windows call.
Imports System.Windows

Namespace Global.HelperWpf

  ''' <summary>A message box shown over every other window (Common6.UI's, under the name OCP uses).</summary>
  Partial Public Class TopMostMessageBox

    Public Shared Function Show(message As String, title As String, buttons As MessageBoxButton, image As MessageBoxImage, Optional defaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
      Return GaldeLio.Common6.UI.TopMostMessageBox.Show(message, title, buttons, image, defaultResult)
    End Function

  End Class

End Namespace
