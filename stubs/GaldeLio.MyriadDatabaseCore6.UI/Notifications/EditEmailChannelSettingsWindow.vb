' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's e-mail channel editor: the sender's address and
' name (the mail server settings stay as they are).
Imports System.Windows
Imports System.Windows.Controls
Namespace Notifications
  Partial Public Class EditEmailChannelSettingsWindow
    Inherits Window

    Public Sub New(settings As MyriadDatabaseCore6.Notifications.EmailChannelSettings)
      Title = "E-mail Settings"
      Width = 400
      SizeToContent = SizeToContent.Height
      WindowStartupLocation = WindowStartupLocation.CenterOwner
      Dim panel As New StackPanel With {.Margin = New Thickness(10)}
      Dim address As New TextBox With {.Text = settings.EmailSender.Address}
      Dim name As New TextBox With {.Text = settings.EmailSender.DisplayName}
      panel.Children.Add(New TextBlock With {.Text = "Sender address"})
      panel.Children.Add(address)
      panel.Children.Add(New TextBlock With {.Text = "Sender name", .Margin = New Thickness(0, 6, 0, 0)})
      panel.Children.Add(name)
      Dim ok As New Button With {.Content = "OK", .IsDefault = True, .MinWidth = 75, .Margin = New Thickness(0, 8, 6, 0)}
      Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
      buttons.Children.Add(ok)
      buttons.Children.Add(New Button With {.Content = "Cancel", .IsCancel = True, .MinWidth = 75, .Margin = New Thickness(0, 8, 0, 0)})
      panel.Children.Add(buttons)
      Content = panel
      AddHandler ok.Click, Sub()
                             settings.EmailSender.Address = address.Text
                             settings.EmailSender.DisplayName = name.Text
                             DialogResult = True
                           End Sub
    End Sub
  End Class
End Namespace
