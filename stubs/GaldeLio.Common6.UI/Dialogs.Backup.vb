Imports System.Windows
Imports System.Windows.Controls
' Stand-in for GaldeLio.Common6.UI's small dialogs: folder picker, input box and database picker,
' built from plain WPF controls.
Partial Public Class BrowseForFolder
  ''' <summary>The chosen folder, or "" when cancelled.</summary>
  Public Shared Function ShowDialog(owner As Window, description As String, selectedPath As String) As String
    Using dialog As New System.Windows.Forms.FolderBrowserDialog With {.Description = description, .SelectedPath = If(selectedPath, "")}
      Return If(dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK, dialog.SelectedPath, "")
    End Using
  End Function
End Class

Friend Module DialogBuilder
  ''' <summary>A dialog with a prompt, the given input control and OK/Cancel; True on OK.</summary>
  Friend Function Ask(owner As Object, title As String, prompt As String, input As Control) As Boolean
    Dim panel As New StackPanel With {.Margin = New Thickness(10)}
    panel.Children.Add(New TextBlock With {.Text = prompt, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 6)})
    panel.Children.Add(input)
    Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 8, 0, 0)}
    Dim ok As New Button With {.Content = "OK", .IsDefault = True, .MinWidth = 75, .Margin = New Thickness(0, 0, 6, 0)}
    buttons.Children.Add(ok)
    buttons.Children.Add(New Button With {.Content = "Cancel", .IsCancel = True, .MinWidth = 75})
    panel.Children.Add(buttons)
    Dim dialog As New Window With {.Title = title, .Content = panel, .Width = 400, .SizeToContent = SizeToContent.Height, .WindowStartupLocation = WindowStartupLocation.CenterOwner, .Owner = TryCast(owner, Window)}
    AddHandler ok.Click, Sub() dialog.DialogResult = True
    Return dialog.ShowDialog() = True
  End Function
End Module

Partial Public Class GoodInputbox
  ''' <summary>Asks for a text; True (and value set) on OK.</summary>
  Public Shared Function Show(owner As Object, prompt As String, ByRef value As String, defaultValue As String, title As String, validator As Object) As Boolean
    Dim box As New TextBox With {.Text = If(defaultValue, "")}
    If Not Ask(owner, title, prompt, box) Then Return False
    value = box.Text
    Return True
  End Function
End Class

Partial Public Class SelectDatabaseParams
  Public Property SelectedDatabase As String
  Public Property AllowEditing As Boolean
End Class

Partial Public Class SelectDatabaseWindow
  ''' <summary>Offers the databases (folders) under the connection string folder; "" when cancelled.</summary>
  Public Shared Function Show(owner As Window, connectionString As String, databaseType As DatabaseDescription.DatabaseTypeEnum, title As String, params As SelectDatabaseParams) As String
    Dim names = If(IO.Directory.Exists(connectionString), IO.Directory.GetDirectories(connectionString).Select(AddressOf IO.Path.GetFileName).Where(Function(n) n <> "Settings").ToList, New List(Of String))
    Dim box As New ComboBox With {.ItemsSource = names, .IsEditable = params.AllowEditing, .Text = If(params.SelectedDatabase, "")}
    Return If(Ask(owner, title, title, box), box.Text, "")
  End Function
End Class
