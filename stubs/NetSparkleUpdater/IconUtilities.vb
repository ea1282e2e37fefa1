' Stand-in for NetSparkleUpdater.UI.WPF (not served here): the update windows' factory and icon helper.
Imports System.Windows
Imports System.Windows.Media

Namespace UI.WPF
  Partial Public Class IconUtilities
    Public Shared Function ToImageSource(icon As System.Drawing.Icon) As ImageSource
      Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, Imaging.BitmapSizeOptions.FromEmptyOptions())
    End Function
  End Class
End Namespace
