' Edits the settings of an IP/serial output held in a view model and saves them to the database
' when the user confirms. The format text and the alternate strings are edited in different
' places. The format creator dialog writes the format text straight into the model settings.
' Alternate strings and "FILE:" entries are collected in ViewModel.AlternateStrings and copied
' into the settings only when OK is pressed. OK then validates the settings, saves them
' asynchronously and, for an output never saved before, registers it with its station before
' closing with DialogResult True.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.OCP.Storage
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadOCP6.Outputs
Imports Microsoft.Win32
Imports Prism.Commands

''' <summary>
''' Interaction logic for IpSerialOutputSettingsWindow.xaml
''' </summary>
Public Class IpSerialOutputSettingsWindow
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Private _ViewModel As IpSerialOutputSettingsViewModel
    Public Property ViewModel As IpSerialOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As IpSerialOutputSettingsViewModel)
            ' A new view model raises PropertyChanged with Nothing so that every binding
            ' refreshes, and the icon is then rebuilt from the new model.
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                NotifyPropertyChanged(Nothing)
                OutputIcon = OCPFN.GetOutputIcon(ViewModel.Model, Me)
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
                NotifyPropertyChanged("OutputIcon")
            End If
        End Set
    End Property

    Public Sub New(vm As IpSerialOutputSettingsViewModel)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = vm
    End Sub

    Public ReadOnly Property ComPorts As IEnumerable(Of String)
        Get
            ' The system is queried again on each read, so the list shows the ports present when
            ' the binding reads it.
            Return SerialPort.GetPortNames()
        End Get
    End Property

    Public ReadOnly Property ShowFormatCreatorCommand As New DelegateCommand(AddressOf ShowFormatCreator)
    Private Sub ShowFormatCreator()
        Dim w As New FormatCreatorWindow(ViewModel.Model.Station)
        w.Owner = Me
        w.FormatText = ViewModel.Model.Settings.SimpleTextFormat
        Dim result = w.ShowDialog()
        ' ShowDialog returns a nullable Boolean. Both False and Nothing fail this test, so the
        ' stored format changes only when the dialog closes with True.
        If result Then
            ViewModel.Model.Settings.SimpleTextFormat = w.FormatText
        End If
    End Sub

    Private Sub AddStringMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddStringMenuItem.Click
        AddAltString()
    End Sub

    Private Sub AddFileMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddFileMenuItem.Click
        AddAltFile()
    End Sub

    Private Sub AddAltString()
        Dim value As String = ""
        If GoodInputbox.Show(Me, OCPResources.EnterStringToAddToAlternateStringsText, value, "",
                OCPResources.AddAlternateStringText, New GoodInputBoxParams(GoodInputBoxParams.ValidCharsEnum.All)) Then
            ' Empty or whitespace-only input is dropped even when the box is confirmed.
            If Not String.IsNullOrWhiteSpace(value) Then
                ViewModel.AlternateStrings.Add(value)
            End If
        End If
    End Sub

    Private Sub AddAltFile()
        Dim myFileDialog As New OpenFileDialog()
        myFileDialog.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        If myFileDialog.ShowDialog(Me) Then
            ' A file is kept in the same list as plain strings, marked by the "FILE:" prefix
            ' before its full path.
            ViewModel.AlternateStrings.Add("FILE:" & myFileDialog.FileName)
        End If
    End Sub

    Public ReadOnly Property RemoveAlternateStringCommand As New DelegateCommand(AddressOf RemoveAlternateString, AddressOf CanRemoveAlternateString)
    Private Sub RemoveAlternateString()
        If AlternateStringsListBox.SelectedIndex >= 0 Then
            ' Removal goes by value, so if the same text appears twice, the first equal entry goes
            ' rather than necessarily the selected one.
            ViewModel.AlternateStrings.Remove(CStr(AlternateStringsListBox.SelectedItem))
            RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub
    Private Function CanRemoveAlternateString() As Boolean
        ' The command is created before InitializeComponent assigns the named list box, so
        ' CanExecute can be asked while it is still Nothing.
        Return AlternateStringsListBox IsNot Nothing AndAlso AlternateStringsListBox.SelectedIndex >= 0
    End Function

    Private Sub AlternateStringsListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles AlternateStringsListBox.SelectionChanged
        RemoveAlternateStringCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub OutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' WPF bindings format numbers and dates with the element's Language, not the thread
        ' culture, so it is set from the current culture here.
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(Thread.CurrentThread.CurrentCulture.Name)
        RemoveWindowControlBoxes(Me)
    End Sub
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
    End Sub
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' OnSourceInitialized runs once the window handle exists, and the background hook is
        ' applied only under the dark theme.
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub
    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Reference 0 marks an output not yet stored, and it is read before the save so the
        ' new-output branch can be chosen afterwards.
        Dim newOutput As Boolean = ViewModel.Model.Reference = 0

        ' The list is copied in before validation, so ValidateSettings checks the alternate
        ' strings the user actually sees.
        ViewModel.Model.Settings.AlternateStrings = ViewModel.AlternateStrings.ToList

        Try
            ViewModel.Model.Settings.ValidateSettings()
        Catch ex As Exception
            ' A validation failure shows its message and leaves the window open with nothing
            ' saved.
            TopMostMessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End Try
        Try
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, ViewModel.Model.Settings, Nothing)
            If newOutput Then
                ' The reference the save left in Settings.DBReference is adopted, and the output
                ' is added to its station only on this first save.
                ViewModel.Model.Reference = ViewModel.Model.Settings.DBReference
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If
            DialogResult = True
        Catch ex As Exception
            ' On a save failure DialogResult stays unset, so the window remains open for another
            ' attempt or Cancel.
            ReportError(OCPResources.SavingTheOutputSettingsErrorText, ex, False)
        End Try
    End Sub
End Class
