' Stand-in for GaldeLio.Common6.UI's GoodInputbox (GaldeLio library): a dialog asking for one line of text.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class GoodInputbox

  ''' <summary>Shows the prompt with text in an edit box; True (and the edited text) when OK was pressed.</summary>
  Public Shared Function Show(owner As Window, prompt As String, ByRef text As String, helpText As String, title As String, parameters As GoodInputBoxParams) As Boolean
    Dim box As New TextBox With {.Text = text, .Margin = New Thickness(0, 6, 0, 6), .MinWidth = 320}
    Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(4)}
    Dim cancel As New Button With {.Content = "Cancel", .IsCancel = True, .Width = 80, .Margin = New Thickness(4)}
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
    buttons.Children.Add(ok)
    buttons.Children.Add(cancel)
    Dim panel As New StackPanel With {.Margin = New Thickness(10)}
    panel.Children.Add(New TextBlock With {.Text = prompt, .TextWrapping = TextWrapping.Wrap})
    panel.Children.Add(box)
    If Not String.IsNullOrEmpty(helpText) Then panel.Children.Add(New TextBlock With {.Text = helpText, .TextWrapping = TextWrapping.Wrap})
    panel.Children.Add(buttons)
    Dim window As New Window With {.Title = title, .Content = panel, .Owner = owner, .SizeToContent = SizeToContent.WidthAndHeight,
      .ResizeMode = ResizeMode.NoResize, .WindowStartupLocation = If(owner Is Nothing, WindowStartupLocation.CenterScreen, WindowStartupLocation.CenterOwner)}
    AddHandler ok.Click, Sub() window.DialogResult = True
    AddHandler window.Loaded, Sub() box.Focus()
    If window.ShowDialog() <> True Then Return False
    text = box.Text
    Return True
  End Function

End Class
