' Converts a System.Drawing icon into a WPF ImageSource so that GDI+ icons can be shown in WPF.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Friend Module modIconManager

	Public Function ToImageSource(ByVal icon As System.Drawing.Icon) As ImageSource

		Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())

	End Function

End Module
