' Helper of the stand-in selection windows (profile, database, remote connection): a window with a
' label, an (editable) list of choices and OK/Cancel.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.Windows.Controls

Public Class PromptWindow
  Inherits Window

  Private ReadOnly _Choice As ComboBox

  Public Sub New(title As String, label As String, choices As IEnumerable(Of String), selected As String, allowEditing As Boolean)
    Me.Title = title
    _Choice = New ComboBox With {.IsEditable = allowEditing, .ItemsSource = choices.ToList(), .Text = selected, .Margin = New Thickness(8)}
    If Not allowEditing Then _Choice.SelectedItem = selected
    Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(8)}
    AddHandler ok.Click, Sub() DialogResult = True
    Dim cancel As New Button With {.Content = "Cancel", .IsCancel = True, .Width = 80, .Margin = New Thickness(8)}
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
    buttons.Children.Add(ok)
    buttons.Children.Add(cancel)
    Dim panel As New StackPanel
    panel.Children.Add(New TextBlock With {.Text = label, .Margin = New Thickness(8)})
    panel.Children.Add(_Choice)
    panel.Children.Add(buttons)
    Content = panel
    Width = 420
    SizeToContent = SizeToContent.Height
    WindowStartupLocation = WindowStartupLocation.CenterOwner
  End Sub

  ''' <summary>Shows the window; returns the chosen text, or "" when cancelled.</summary>
  Public Shared Function Ask(owner As Window, title As String, label As String, choices As IEnumerable(Of String), selected As String, allowEditing As Boolean) As String
    Dim win As New PromptWindow(title, label, choices, selected, allowEditing)
    If owner IsNot Nothing AndAlso owner.IsVisible Then win.Owner = owner Else win.WindowStartupLocation = WindowStartupLocation.CenterScreen
    Return If(win.ShowDialog() = True, If(win._Choice.Text, "").Trim(), "")
  End Function

End Class
