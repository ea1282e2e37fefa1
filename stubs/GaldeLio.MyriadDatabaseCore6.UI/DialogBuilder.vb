' Stand-in helper for GaldeLio.MyriadDatabaseCore6.UI's small dialogs: a plain WPF dialog with a prompt,
' one input control and OK/Cancel.
Imports System.Windows.Controls

Friend Module DialogBuilder
  Friend Function ShowInputDialog(owner As Window, title As String, prompt As String, input As Control) As Boolean
    Dim panel As New StackPanel With {.Margin = New Thickness(12)}
    panel.Children.Add(New TextBlock With {.Text = prompt, .Margin = New Thickness(0, 0, 0, 8)})
    panel.Children.Add(input)
    Dim ok As New Button With {.Content = "_OK", .IsDefault = True, .MinWidth = 75, .Margin = New Thickness(0, 12, 8, 0)}
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
    buttons.Children.Add(ok)
    buttons.Children.Add(New Button With {.Content = "_Cancel", .IsCancel = True, .MinWidth = 75, .Margin = New Thickness(0, 12, 0, 0)})
    panel.Children.Add(buttons)
    Dim win As New Window With {.Title = title, .Content = panel, .SizeToContent = SizeToContent.WidthAndHeight, .ResizeMode = ResizeMode.NoResize, .MinWidth = 300,
                                .WindowStartupLocation = If(owner Is Nothing, WindowStartupLocation.CenterScreen, WindowStartupLocation.CenterOwner)}
    If owner IsNot Nothing AndAlso owner.IsVisible Then win.Owner = owner
    AddHandler ok.Click, Sub() win.DialogResult = True
    Return win.ShowDialog() = True
  End Function
End Module
