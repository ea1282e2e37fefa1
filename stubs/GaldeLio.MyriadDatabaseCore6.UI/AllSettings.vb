' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's settings pages (Myriad database UI library): edits
' the profile's file locations and, when given, a program's settings object (its InitialDatabase
' and MinimiseToSystemTray), inside a ContentControlWrapper.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class AllSettings
  Inherits UserControl

  Public Shared ReadOnly SharedSettingsProperty As DependencyProperty = DependencyProperty.Register(NameOf(SharedSettings), GetType(SharedSettings), GetType(AllSettings))
  Public Shared ReadOnly ToolsSharedSettingsProperty As DependencyProperty = DependencyProperty.Register(NameOf(ToolsSharedSettings), GetType(Object), GetType(AllSettings))
  Public Shared ReadOnly OcpSettingsProperty As DependencyProperty = DependencyProperty.Register(NameOf(OcpSettings), GetType(Object), GetType(AllSettings))

  Public Property SharedSettings As SharedSettings
    Get
      Return CType(GetValue(SharedSettingsProperty), SharedSettings)
    End Get
    Set(value As SharedSettings)
      SetValue(SharedSettingsProperty, value)
    End Set
  End Property

  Public Property ToolsSharedSettings As Object
    Get
      Return GetValue(ToolsSharedSettingsProperty)
    End Get
    Set(value As Object)
      SetValue(ToolsSharedSettingsProperty, value)
    End Set
  End Property

  Public Property OcpSettings As Object
    Get
      Return GetValue(OcpSettingsProperty)
    End Get
    Set(value As Object)
      SetValue(OcpSettingsProperty, value)
    End Set
  End Property

  Public Sub New()
    Dim panel As New StackPanel With {.MinWidth = 400}
    For Each field In {("Databases folder (Data Source)", "SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString"), ("Data folder", "SharedSettings.FileLocations.Data"), ("Social media folder", "SharedSettings.FileLocations.Social"), ("Database", "OcpSettings.InitialDatabase")}
      panel.Children.Add(New Label With {.Content = field.Item1})
      Dim box As New TextBox With {.Margin = New Thickness(2)}
      box.SetBinding(TextBox.TextProperty, New Binding(field.Item2) With {.Source = Me, .Mode = BindingMode.TwoWay})
      panel.Children.Add(box)
    Next
    Dim tray As New CheckBox With {.Content = "Minimise to the system tray", .Margin = New Thickness(2, 8, 2, 2)}
    tray.SetBinding(CheckBox.IsCheckedProperty, New Binding("OcpSettings.MinimiseToSystemTray") With {.Source = Me, .Mode = BindingMode.TwoWay})
    panel.Children.Add(tray)
    Content = panel
  End Sub

End Class
