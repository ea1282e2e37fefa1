' Stand-in for the database library's importer group settings window and wizard: one form with a
' field for each group setting, bound to the group; OK keeps the changes (the caller writes them).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups

Namespace ImporterGroups

  Public Class GroupSettingsWindow
    Inherits Window

    Private ReadOnly _Fields As New StackPanel With {.Margin = New Thickness(8)}

    Public Property Database As MyriadDatabase
    Public Property DropboxHelper As DropboxHelper
    Public Property OneDriveHelper As AutoImporterOneDriveHelper

    Public Property ImporterGroup As ImporterGroup
      Get
        Return TryCast(DataContext, ImporterGroup)
      End Get
      Set(value As ImporterGroup)
        DataContext = value
      End Set
    End Property

    Public Sub New(database As MyriadDatabase)
      Me.Database = database
      Title = "Importer group settings"
      Width = 520
      SizeToContent = SizeToContent.Height
      WindowStartupLocation = WindowStartupLocation.CenterOwner
      AddTextBox("Group name", NameOf(ImporterGroup.GroupName))
      AddField("Enabled", New CheckBox, CheckBox.IsCheckedProperty, NameOf(ImporterGroup.IsEnabled))
      AddChoice("Source", GetType(GroupSettings.SourceTypeEnum), "Settings.SourceType")
      AddTextBox("Folder / remote path", "Settings.SourceFolder")
      AddTextBox("File masks (;)", "Settings.FileMask")
      AddField("Include sub-folders", New CheckBox, CheckBox.IsCheckedProperty, "Settings.IncludeSubDirectories")
      AddChoice("Files to import", GetType(GroupSettings.SourceFileSelectionTypeEnum), "Settings.SourceFileSelectionType")
      AddTextBox("FTP server", "Settings.FtpServer")
      AddTextBox("FTP port", "Settings.FtpPort")
      AddField("Requires credentials", New CheckBox, CheckBox.IsCheckedProperty, "Settings.RequiresCredentials")
      AddTextBox("Login name", "Settings.Username")
      AddTextBox("Password", "Settings.Password")
      AddChoice("Media item type", GetType(GroupSettings.MediaItemTypeEnum), "Settings.DestinationMediaItemType")
      AddChoice("Media ids", GetType(GroupSettings.MediaRangeTypeEnum), "Settings.DestinationMediaRangeType")
      AddTextBox("Range start", "Settings.DestinationRangeStart")
      AddTextBox("Range end", "Settings.DestinationRangeEnd")
      Dim ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(8)}
      AddHandler ok.Click, Sub() DialogResult = True
      Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
      buttons.Children.Add(ok)
      buttons.Children.Add(New Button With {.Content = "Cancel", .IsCancel = True, .Width = 80, .Margin = New Thickness(8)})
      _Fields.Children.Add(buttons)
      Content = _Fields
    End Sub

    Private Sub AddField(label As String, field As FrameworkElement, dp As DependencyProperty, path As String)
      field.SetBinding(dp, New Binding(path) With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
      Dim row As New DockPanel With {.Margin = New Thickness(0, 2, 0, 2)}
      row.Children.Add(New TextBlock With {.Text = label, .Width = 160})
      row.Children.Add(field)
      _Fields.Children.Add(row)
    End Sub

    Private Sub AddTextBox(label As String, path As String)
      AddField(label, New TextBox, TextBox.TextProperty, path)
    End Sub

    Private Sub AddChoice(label As String, enumType As Type, path As String)
      AddField(label, New ComboBox With {.ItemsSource = [Enum].GetValues(enumType)}, ComboBox.SelectedItemProperty, path)
    End Sub

  End Class

  Public Class ImporterGroupWizardWindow
    Inherits GroupSettingsWindow

    Public Sub New(database As MyriadDatabase)
      MyBase.New(database)
      Title = "New importer group"
    End Sub

  End Class

End Namespace
