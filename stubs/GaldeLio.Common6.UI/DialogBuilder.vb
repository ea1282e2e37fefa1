' Stand-in helper for GaldeLio.Common6.UI's small dialogs (the GaldeLio library can't be had), also used by
' the other stand-in libraries' windows: builds a plain WPF dialog with a prompt, one input control and OK/Cancel,
' or a window's list of items to tick with OK.
Imports System.Windows.Controls

Public Module DialogBuilder

  ''' <summary>Shows a modal dialog around the input; True when OK was pressed.</summary>
  Public Function ShowInputDialog(owner As Window, title As String, prompt As String, input As Control) As Boolean
    Dim panel As New StackPanel With {.Margin = New Thickness(12)}
    panel.Children.Add(New TextBlock With {.Text = prompt, .TextWrapping = TextWrapping.Wrap, .MaxWidth = 400, .Margin = New Thickness(0, 0, 0, 8)})
    input.MinWidth = 250
    panel.Children.Add(input)
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 12, 0, 0)}
    Dim ok As New Button With {.Content = "_OK", .IsDefault = True, .MinWidth = 75, .Margin = New Thickness(0, 0, 8, 0)}
    buttons.Children.Add(ok)
    buttons.Children.Add(New Button With {.Content = "_Cancel", .IsCancel = True, .MinWidth = 75})
    panel.Children.Add(buttons)
    Dim win As New Window With {.Title = title, .Content = panel, .SizeToContent = SizeToContent.WidthAndHeight, .ResizeMode = ResizeMode.NoResize,
                                .WindowStartupLocation = If(owner Is Nothing, WindowStartupLocation.CenterScreen, WindowStartupLocation.CenterOwner)}
    If owner IsNot Nothing AndAlso owner.IsVisible Then win.Owner = owner
    AddHandler ok.Click, Sub() win.DialogResult = True
    AddHandler win.Loaded, Sub() input.Focus()
    Return win.ShowDialog() = True
  End Function

  ''' <summary>Makes the grid of items to tick the window's content, with OK below it (commits the grid, closes with True).</summary>
  Public Sub SetCheckListContent(win As Window, grid As DataGrid)
    Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(4), .HorizontalAlignment = HorizontalAlignment.Right}
    AddHandler ok.Click, Sub()
                           grid.CommitEdit(DataGridEditingUnit.Row, True)
                           win.DialogResult = True
                         End Sub
    Dim panel As New DockPanel
    DockPanel.SetDock(ok, Dock.Bottom)
    panel.Children.Add(ok)
    panel.Children.Add(grid)
    win.Content = panel
  End Sub

  ''' <summary>Lets the user pick (or, when editable, type) one of the names; "" when cancelled.</summary>
  Public Function PickName(owner As Window, title As String, names As IEnumerable(Of String), selected As String, editable As Boolean) As String
    Dim combo As New ComboBox With {.ItemsSource = names.ToList(), .IsEditable = editable, .Text = If(selected, "")}
    If Not ShowInputDialog(owner, title, title, combo) Then Return ""
    Return If(combo.Text, "").Trim()
  End Function

End Module
