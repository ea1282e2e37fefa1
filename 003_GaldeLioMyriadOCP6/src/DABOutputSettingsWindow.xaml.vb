' A WPF dialog for editing the settings of one DAB output, held in the DABOutputSettingsViewModel
' passed to the constructor. The window implements INotifyPropertyChanged itself so that its XAML
' can bind to ViewModel, OutputIcon and OutputDescription. The password and alternate-string list
' are edited in the view model and copied into the model's settings only when OK is pressed. The
' settings are then validated and written to the database. An output whose Reference was 0 is then
' given its new reference and added to its station.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadOCP6.My.Resources
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6.Outputs
Imports Telerik.Windows

Public Class DABOutputSettingsWindow
    Implements INotifyPropertyChanged

    ' Define the event
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Passing Nothing as propName tells WPF that every property of the window changed, so all
    ''' bindings refresh.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Sub New(vm As DABOutputSettingsViewModel)
        Me.InitializeComponent()
        ' vm must not be Nothing, because the ViewModel setter reads its Model to build the icon.
        Me.ViewModel = vm
    End Sub

    Private Sub DABOutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Makes bound numbers and dates format with the thread's current culture instead of WPF's
        ' default language.
        Me.Language = XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        HelperWpf.RemoveWindowControlBoxes(Me)

        ' PasswordBox.Password cannot be data-bound, so it is copied in here and read back in
        ' OkButton_Click.
        Me.PasswordBox.Password = Me.ViewModel.Password
    End Sub

    Private WithEvents _ViewModel As DABOutputSettingsViewModel
    Public Property ViewModel As DABOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As DABOutputSettingsViewModel)
            ' Assigning the same instance again does nothing; a new instance refreshes all
            ' bindings and recomputes the icon.
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                Me.NotifyPropertyChanged(Nothing)

                Me.OutputIcon = OCPFN.GetOutputIcon(Me.ViewModel.Model, Me)
            End If
        End Set
    End Property

    Private _OutputIcon As System.Windows.Media.ImageSource
    Public Property OutputIcon As System.Windows.Media.ImageSource
        Get
            Return _OutputIcon
        End Get
        Set(value As System.Windows.Media.ImageSource)
            If _OutputIcon Is Nothing OrElse Not _OutputIcon.Equals(value) Then
                _OutputIcon = value
                Me.NotifyPropertyChanged(NameOf(OutputIcon))
            End If
        End Set
    End Property

    Public ReadOnly Property OutputDescription As String
        Get
            If Me.ViewModel IsNot Nothing Then
                ' With no view model, an empty description is returned.
                Return Me.ViewModel.OutputType.EnumDescription
            Else
                Return ""
            End If
        End Get
    End Property

#Region " Commands "

    Private ReadOnly _ShowFormatCreatorCommand As New Prism.Commands.DelegateCommand(AddressOf ShowFormatCreator)
    Public ReadOnly Property ShowFormatCreatorCommand As Prism.Commands.DelegateCommand
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property
    Private Sub ShowFormatCreator()
        Dim fcw As New FormatCreatorWindow(Me.ViewModel.Model.Station)
        fcw.Owner = Me
        fcw.FormatText = Me.ViewModel.Model.Settings.SimpleTextFormat
        ' ShowDialog returns a nullable Boolean; the format is written back only when the creator
        ' window ends with True.
        If fcw.ShowDialog Then
            Me.ViewModel.Model.Settings.SimpleTextFormat = fcw.FormatText
        End If
    End Sub

    Private Sub AddStringMenuItem_Click(sender As Object, e As RadRoutedEventArgs) Handles AddStringMenuItem.Click
        AddAltString()
    End Sub
    Private Sub AddFileMenuItem_Click(sender As Object, e As RadRoutedEventArgs) Handles AddFileMenuItem.Click
        AddAltFile()
    End Sub

    Private Sub AddAltString()
        Dim newString = ""
        If GoodInputbox.Show(Me, OCPResources.EnterStringToAddToAlternateStringsText, newString, "", OCPResources.AddAlternateStringText, New GoodInputBoxParams(GoodInputBoxParams.ValidCharsEnum.All)) Then
            ' Empty or whitespace-only input is dropped, even when the input box was confirmed.
            If Not String.IsNullOrWhiteSpace(newString) Then
                ViewModel.AlternateStrings.Add(newString)
            End If
        End If
    End Sub

    Private Sub AddAltFile()
        Dim fp As New Microsoft.Win32.OpenFileDialog
        fp.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        If fp.ShowDialog(Me) Then
            ' The "FILE:" prefix marks this entry as a file path rather than literal text in the
            ' same list.
            ViewModel.AlternateStrings.Add("FILE:" & fp.FileName)
        End If

    End Sub

    Private ReadOnly _RemoveAlternateStringCommand As New Prism.Commands.DelegateCommand(AddressOf RemoveAlternateString, AddressOf CanRemoveAlternateString)
    Public ReadOnly Property RemoveAlternateStringCommand As Prism.Commands.DelegateCommand
        Get
            Return _RemoveAlternateStringCommand
        End Get
    End Property
    Private Sub RemoveAlternateString()
        If AlternateStringsListBox.SelectedIndex >= 0 Then
            ' Removes the first entry equal to the selected text, so with duplicates, an earlier
            ' copy goes first.
            Me.ViewModel.AlternateStrings.Remove(CType(AlternateStringsListBox.SelectedItem, String))
            HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        End If

    End Sub
    Private Function CanRemoveAlternateString() As Boolean
        ' CanExecute can be queried before the named list box exists, so a missing control means
        ' nothing can be removed.
        If AlternateStringsListBox Is Nothing Then Return False
        Return AlternateStringsListBox.SelectedIndex >= 0
    End Function

    Private Sub AlternateStringsListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles AlternateStringsListBox.SelectionChanged
        ' Re-queries CanRemoveAlternateString so the remove command enables or disables with the
        ' selection.
        RemoveAlternateStringCommand.RaiseCanExecuteChanged()
    End Sub

#End Region


    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        ' Setting DialogResult closes the dialog and makes ShowDialog return False; nothing has
        ' been copied to the model.
        Me.DialogResult = False

    End Sub

    Protected Overrides Sub OnSourceInitialized(e As System.EventArgs)
        MyBase.OnSourceInitialized(e)
        ' The background hook is attached only under the dark Telerik theme.
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
            Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub


    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Captured before saving, because a Reference of 0 is what marks an output that has not
        ' yet been stored.
        Dim isNew = ViewModel.Model.Reference = 0
        Me.ViewModel.Password = Me.PasswordBox.Password
        ' Copies the list so the settings get a snapshot rather than the view model's live
        ' collection.
        Me.ViewModel.Model.Settings.AlternateStrings = Me.ViewModel.AlternateStrings.ToList

        Try
            'validate values throws exceptions
            Me.ViewModel.Model.Settings.ValidateSettings()
        Catch ex As Exception
            ' A validation failure shows its message and leaves the dialog open without saving.
            HelperWpf.TopMostMessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End Try

        Try
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, Me.ViewModel.Model.Settings, Nothing)

            If isNew Then
                ' For a new output, the reference is read from the settings after the write and
                ' the output joins the station's list; existing outputs are only rewritten.
                ViewModel.Model.Reference = Me.ViewModel.Model.Settings.DBReference
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If
            Me.DialogResult = True
        Catch ex As Exception
            ' On a failed save, DialogResult stays unset, so the dialog remains open for another
            ' attempt.
            DebugCode.ReportError(OCPResources.SavingTheOutputSettingsErrorText, ex, False)
        End Try
    End Sub
End Class
