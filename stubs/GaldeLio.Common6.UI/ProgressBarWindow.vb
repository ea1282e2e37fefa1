' Stand-in for GaldeLio.Common6.UI's progress window: caption, progress bar and a Cancel button that
' cancels the progress' token.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class ProgressBarWindow
  Inherits Window

  Public Sub New(progress As ProgressClass)
    DataContext = progress
    Dim caption As New TextBlock With {.Margin = New Thickness(8)}
    caption.SetBinding(TextBlock.TextProperty, NameOf(ProgressClass.CurrentActionCaption))
    Dim bar As New ProgressBar With {.Height = 18, .Margin = New Thickness(8), .Maximum = 100}
    bar.SetBinding(ProgressBar.ValueProperty, NameOf(ProgressClass.CurrentActionProgress))
    Dim cancel As New Button With {.Content = "Cancel", .Width = 80, .Margin = New Thickness(8), .HorizontalAlignment = HorizontalAlignment.Right}
    AddHandler cancel.Click, Sub() progress.CancellationTokenSource?.Cancel()
    Dim panel As New StackPanel
    panel.Children.Add(caption)
    panel.Children.Add(bar)
    panel.Children.Add(cancel)
    Content = panel
    Width = 420
    SizeToContent = SizeToContent.Height
    WindowStartupLocation = WindowStartupLocation.CenterOwner
    ShowInTaskbar = False
  End Sub

End Class
