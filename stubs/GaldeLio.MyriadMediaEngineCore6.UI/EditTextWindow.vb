' Stand-in for GaldeLio.MyriadMediaEngineCore6.UI's EditTextWindow: shows a text (that can be copied) with OK/Cancel.
Imports System.Windows.Controls

Partial Public Class EditTextWindow
  Inherits Window

  Private ReadOnly _Box As New TextBox With {.TextWrapping = TextWrapping.Wrap, .AcceptsReturn = True, .Margin = New Thickness(8), .MinHeight = 120}

  Public Sub New()
    Title = GetApplicationTitle()
    Width = 480
    SizeToContent = SizeToContent.Height
    WindowStartupLocation = WindowStartupLocation.CenterOwner
    Dim panel As New DockPanel
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(8)}
    Dim ok As New Button With {.Content = "_OK", .IsDefault = True, .MinWidth = 75, .Margin = New Thickness(0, 0, 8, 0)}
    AddHandler ok.Click, Sub() DialogResult = True
    buttons.Children.Add(ok)
    buttons.Children.Add(New Button With {.Content = "_Cancel", .IsCancel = True, .MinWidth = 75})
    DockPanel.SetDock(buttons, Dock.Bottom)
    panel.Children.Add(buttons)
    panel.Children.Add(_Box)
    Content = panel
  End Sub

  Public Property TextString As String
    Get
      Return _Box.Text
    End Get
    Set(value As String)
      _Box.Text = value
    End Set
  End Property

End Class
