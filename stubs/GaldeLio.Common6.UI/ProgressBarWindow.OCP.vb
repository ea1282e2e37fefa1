' Stand-in for GaldeLio.Common6.UI's progress window (GaldeLio UI library): shows a ProgressClass's
' caption and percentage.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class ProgressBarWindow
  Inherits Window

  Public Sub New(progress As GaldeLio.Common6.ProgressClass)
    DataContext = progress
    Width = 400
    SizeToContent = SizeToContent.Height
    WindowStyle = WindowStyle.ToolWindow
    WindowStartupLocation = WindowStartupLocation.CenterOwner
    Dim caption As New TextBlock With {.Margin = New Thickness(8)}
    caption.SetBinding(TextBlock.TextProperty, New Binding("CurrentActionCaption"))
    Dim bar As New ProgressBar With {.Height = 16, .Margin = New Thickness(8), .Maximum = 100}
    bar.SetBinding(ProgressBar.ValueProperty, New Binding("CurrentActionProgress"))
    Dim panel As New StackPanel
    panel.Children.Add(caption)
    panel.Children.Add(bar)
    Content = panel
  End Sub

End Class
