' Dialog that edits one HTTP output's settings through a view model and saves them when OK is
' pressed. The constructor sets the view model, which refreshes every binding and the output icon,
' and copies the stored password into the password box by hand. Commands exposed as properties
' open the format creator and remove alternate strings, and menu items add new strings or files to
' the same list. On OK the alternate strings are copied back, the settings are validated, the
' password is copied, and the settings are written to storage asynchronously. For a new output,
' the new reference is then assigned and the output is registered with its station before the
' dialog closes with True.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Prism.Commands
Imports GaldeLio.MyriadDatabaseCore6


Public Class HttpOutputSettingsWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Becomes True only when Loaded fires, so protocol selection changes raised during initial
    ''' binding leave the port alone.
    ''' </summary>
    Private _loaded As Boolean

    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Private _ViewModel As Outputs.HttpOutputSettingsViewModel

    Public Property ViewModel As Outputs.HttpOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As Outputs.HttpOutputSettingsViewModel)
            ' Passing Nothing to NotifyPropertyChanged tells WPF that every property changed,
            ' which also refreshes derived values such as OutputDescription; the icon is then
            ' rebuilt from the new model.
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                NotifyPropertyChanged(Nothing)
                OutputIcon = Ocpfn.GetOutputIcon(ViewModel.Model, Me)
            End If
        End Set
    End Property

    Private _OutputIcon As ImageSource


    Public Property OutputIcon As ImageSource
        Get
            Return _OutputIcon
        End Get
        Set(value As ImageSource)
            If _OutputIcon Is Nothing OrElse Not _OutputIcon.Equals(value) Then
                _OutputIcon = value
                NotifyPropertyChanged(NameOf(OutputIcon))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no change notification of its own and is refreshed only through the all-properties
    ''' notification raised when ViewModel is set; it gives an empty string until a view model
    ''' exists.
    ''' </summary>
    Public ReadOnly Property OutputDescription As String
        Get
            If ViewModel IsNot Nothing Then
                Return EnumFunctions.EnumDescription(ViewModel.OutputType)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Sub New(vm As Outputs.HttpOutputSettingsViewModel)

        ' This call is required by the designer.
        InitializeComponent()

        ViewModel = vm

        ' PasswordBox.Password is not a dependency property and cannot be bound, so the stored
        ' value is loaded here and read back in OkButton_Click.
        PasswordTextBox.Password = ViewModel.Model.Settings.Password

    End Sub

    Private Sub OutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' WPF bindings format values as en-US by default; this makes them use the current thread's
        ' culture instead.
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        HelperWpf.RemoveWindowControlBoxes(Me)
        _loaded = True
    End Sub


    Private ReadOnly _ShowFormatCreatorCommand As New DelegateCommand(AddressOf ShowFormatCreator)

    Public ReadOnly Property ShowFormatCreatorCommand As DelegateCommand
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property

    Private Sub ShowFormatCreator()

        ' The format text is written back only when the dialog returns True; Cancel or closing the
        ' window leaves the existing format untouched.
        Dim fcw = New FormatCreatorWindow(ViewModel.Model.Station) With {.Owner = Me}
        fcw.FormatText = ViewModel.Model.Settings.SimpleTextFormat

        Dim result = fcw.ShowDialog()
        If result IsNot Nothing AndAlso result Then
            ViewModel.Model.Settings.SimpleTextFormat = fcw.FormatText
        End If

    End Sub

    Private Sub AddAltString()
        Dim st As String = ""
        ' A string is added only if the input box returns True and the text is not blank or
        ' whitespace, so empty entries never reach the list.
        If Common6.UI.GoodInputbox.Show(Me, MyriadDatabaseCore6.My.Resources.OCPResources.EnterStringToAddToAlternateStringsText, st, "", MyriadDatabaseCore6.My.Resources.OCPResources.AddAlternateStringText, New Common6.UI.GoodInputBoxParams(Common6.UI.GoodInputBoxParams.ValidCharsEnum.All)) = True Then
            If Not String.IsNullOrWhiteSpace(st) Then ViewModel.AlternateStrings.Add(st)
        End If
    End Sub

    Private Sub AddAltFile()
        Dim ofd As New Microsoft.Win32.OpenFileDialog With {.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"}
        Dim result = ofd.ShowDialog(Me)
        If result IsNot Nothing AndAlso result Then
            ' File entries share the list with plain strings and are marked by a "FILE:" prefix
            ' before the full path.
            ViewModel.AlternateStrings.Add("FILE:" & ofd.FileName)
        End If
    End Sub

    Private ReadOnly _RemoveAlternateStringCommand As New DelegateCommand(AddressOf RemoveAlternateString, AddressOf CanRemoveAlternateString)

    Public ReadOnly Property RemoveAlternateStringCommand As DelegateCommand
        Get
            Return _RemoveAlternateStringCommand
        End Get
    End Property

    Private Sub RemoveAlternateString()
        If AlternateStringsListBox.SelectedIndex >= 0 Then
            ViewModel.AlternateStrings.Remove(CStr(AlternateStringsListBox.SelectedItem))
            ' Removal changes the selection state, so every delegate command re-evaluates whether
            ' it can run.
            HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub

    Private Function CanRemoveAlternateString() As Boolean
        ' CanExecute can be queried before the named list box exists, so it reports False in that
        ' case.
        If AlternateStringsListBox Is Nothing Then
            Return False
        Else
            Return AlternateStringsListBox.SelectedIndex >= 0
        End If
    End Function

    Private Sub AlternateStringsListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles AlternateStringsListBox.SelectionChanged
        RemoveAlternateStringCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Try
            ' Setting DialogResult throws if the window was not shown modally; the exception is
            ' ignored here.
            DialogResult = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ProtocolCombo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ProtocolCombo.SelectionChanged
        ' The port changes only when it still holds the other protocol's default. For example,
        ' switching to Https with port 80 sets it to 443, while switching to Http with port 8080
        ' leaves it at 8080.
        If Me._loaded Then
            ' Default values for http and https protocols
            If ViewModel.Protocol = MyriadDatabaseCore6.OCP.Outputs.HttpOutputSettings.HttpProtocolEnum.Http AndAlso ViewModel.Port = 443 Then
                ViewModel.Port = 80
            ElseIf ViewModel.Protocol = MyriadDatabaseCore6.OCP.Outputs.HttpOutputSettings.HttpProtocolEnum.Https AndAlso ViewModel.Port = 80 Then
                ViewModel.Port = 443
            End If
        End If
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
    End Sub

    Private Sub AddStringMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddStringMenuItem.Click
        AddAltString()
    End Sub

    Private Sub AddFileMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddFileMenuItem.Click
        AddAltFile()
    End Sub

    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

        ' A Reference of 0 marks an output that has not been stored yet; it is read before saving.
        Dim isnew = ViewModel.Model.Reference = 0

        ' The edited list is copied first so that ValidateSettings checks the current alternate
        ' strings.
        ViewModel.Model.Settings.AlternateStrings = ViewModel.AlternateStrings.ToList

        Try

            ViewModel.Model.Settings.ValidateSettings()

        Catch ex As Exception

            HelperWpf.TopMostMessageBox.Show(ex.Message, My.Application.Info.Title,
                MessageBoxButton.OK, MessageBoxImage.Warning)
            ' When validation fails, the dialog stays open and nothing is written.
            Exit Sub

        End Try

        ViewModel.Model.Settings.Password = PasswordTextBox.Password

        Try
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, ViewModel.Model.Settings, Nothing)

            If isnew Then
                ' After the write, the settings carry the database reference, which becomes the
                ' model's reference before the output is added to its station.
                ViewModel.Model.Reference = ViewModel.Model.Settings.DBReference
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If

            DialogResult = True

        Catch ex As Exception
            ' A failed save is reported, and DialogResult stays unset, so the dialog remains open
            ' for another try.
            DebugCode.ReportError(MyriadDatabaseCore6.My.Resources.OCPResources.SavingTheOutputSettingsErrorText, ex, False)
        End Try

    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
