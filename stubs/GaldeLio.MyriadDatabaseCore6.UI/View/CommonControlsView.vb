' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's CommonControlsView (Myriad database UI library):
' edits the settings every output has (name, text format, append text, credentials) of the output
' it is given as DataContext.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace View

  Public Class CommonControlsView
    Inherits UserControl

    Public Sub New()
      Dim grid As New Grid
      grid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
      grid.ColumnDefinitions.Add(New ColumnDefinition)
      Dim row = 0
      For Each field In {("Name", "Settings.Name"), ("Text format", "Settings.SimpleTextFormat"), ("Append text", "Settings.AppendText"),
                         ("Requires credentials", "Settings.RequireCredentials"), ("User name", "Settings.Username")}
        grid.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
        Dim label As New Label With {.Content = field.Item1, .HorizontalAlignment = HorizontalAlignment.Right}
        Grid.SetRow(label, row)
        grid.Children.Add(label)
        Dim editor As FrameworkElement
        If field.Item2.EndsWith("RequireCredentials") Then
          editor = New CheckBox With {.VerticalAlignment = VerticalAlignment.Center}
          editor.SetBinding(CheckBox.IsCheckedProperty, New Binding(field.Item2) With {.Mode = BindingMode.TwoWay})
        Else
          editor = New TextBox With {.Margin = New Thickness(5)}
          editor.SetBinding(TextBox.TextProperty, New Binding(field.Item2) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        End If
        Grid.SetRow(editor, row)
        Grid.SetColumn(editor, 1)
        grid.Children.Add(editor)
        row += 1
      Next
      Content = grid
    End Sub

  End Class

End Namespace
