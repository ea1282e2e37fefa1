' A WPF dialog that edits one DAB output's settings through an ArqivaDABOutputSettingsViewModel
' and saves them to the application's OCP storage when OK is pressed. The password and key id live
' in two PasswordBoxes that are filled on load and read back only in OkButton_Click. Alternate
' strings and gateways are edited in the view model's collections and copied into the model's
' settings just before validation. A successful save registers a new output with its station and
' closes the dialog with a True result.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs.ArqivaDABOutputSettings
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadOCP6.Outputs

Public Class ArqivaDABOutputSettingsWindow : Implements INotifyPropertyChanged

#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' Implements <see cref="INotifyPropertyChanged.PropertyChanged"/>.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Notifies that the given property name has been changed. This is done when the value is changed, <i>after</i> the change.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
#End Region

    ' Constructor.
    Public Sub New(vm As ArqivaDABOutputSettingsViewModel)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ViewModel = vm
    End Sub

    Private Sub ArqivaDABOutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Need to set this so things like DateTimePicker localise.
        Me.Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        RemoveWindowControlBoxes(Me)

        ' PasswordBox.Password is not a dependency property and cannot be bound, so the values are
        ' pushed in here by hand and pulled back out when OK is clicked.
        Me.SecretPasswordBox.Password = Me.ViewModel.Password
        Me.KeyIdPasswordBox.Password = Me.ViewModel.KeyId

    End Sub

#Region "Properties"
    Private WithEvents _ViewModel As ArqivaDABOutputSettingsViewModel
    Public Property ViewModel As ArqivaDABOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As ArqivaDABOutputSettingsViewModel)
            ' The field starts as Nothing, so the assignment made in the constructor always passes
            ' this check; after that, an equal view model is ignored.
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                ' Passing Nothing as the name tells bindings that every property changed, so
                ' OutputDescription, which is derived from the view model, refreshes as well.
                NotifyPropertyChanged(Nothing)

                ' The icon is recomputed from the new view model's model each time the view model
                ' is replaced.
                Me.OutputIcon = OCPFN.GetOutputIcon(Me.ViewModel.Model, Me)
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

    Public ReadOnly Property OutputDescription As String
        Get
            If Me.ViewModel IsNot Nothing Then
                ' With no view model there is no output type to describe, so an empty string is
                ' returned.
                Return EnumDescription(Me.ViewModel.OutputType)
            End If
            Return ""
        End Get
    End Property

#End Region

    Private _ShowFormatCreatorCommand As New Prism.Commands.DelegateCommand(AddressOf ShowFormatCreator)
    Public ReadOnly Property ShowFormatCreatorCommand As Prism.Commands.DelegateCommand
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property

    ''' <summary>
    ''' The format text is shown for editing in a modal FormatCreatorWindow for the output's
    ''' station, and it is written back only when that dialog returns True, so cancelling leaves the
    ''' setting untouched.
    ''' </summary>
    Private Sub ShowFormatCreator()
        Dim fcw As New FormatCreatorWindow(ViewModel.Model.Station)
        fcw.Owner = Me
        fcw.FormatText = Me.ViewModel.Model.Settings.SimpleTextFormat
        If fcw.ShowDialog Then
            Me.ViewModel.Model.Settings.SimpleTextFormat = fcw.FormatText
        End If

    End Sub

#Region "Comment stuff"

    Private Sub AddStringMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddStringMenuItem.Click
        AddAltString()
    End Sub

    Private Sub AddFileMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles AddFileMenuItem.Click
        AddAltFile()
    End Sub

    Private Sub AddAltString()
        Dim txt As String = ""
        If GoodInputbox.Show(Me, My.Resources.OCPResources.EnterStringToAddToAlternateStringsText, txt, "", My.Resources.OCPResources.AddAlternateStringText, New GoodInputBoxParams(GoodInputBoxParams.ValidCharsEnum.All)) Then
            ' Empty or whitespace-only entries are dropped silently, even when the input box was
            ' confirmed.
            If Not String.IsNullOrWhiteSpace(txt) Then
                ' All checks are internal to the OCP code.
                Me.ViewModel.AlternateStrings.Add(txt)
            End If
        End If
    End Sub

    Private Sub AddAltFile()
        Dim od As New Microsoft.Win32.OpenFileDialog
        od.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        If od.ShowDialog(Me) Then
            ' The extra checks are internal.
            Me.ViewModel.AlternateStrings.Add("FILE:" & od.FileName)
        End If
    End Sub

    Private _RemoveAlternateStringCommand As New Prism.Commands.DelegateCommand(AddressOf RemoveAlternateString, AddressOf CanRemoveAlternateString)
    Public ReadOnly Property RemoveAlternateStringCommand As Prism.Commands.DelegateCommand
        Get
            Return _RemoveAlternateStringCommand
        End Get
    End Property

    Private Sub RemoveAlternateString()
        If AlternateStringsListBox.SelectedIndex >= 0 Then
            ' The entry is removed by value, not by index, so with duplicate strings the first
            ' equal entry is the one removed.
            Me.ViewModel.AlternateStrings.Remove(CStr(AlternateStringsListBox.SelectedItem))
            ' Re-evaluating the commands lets the Remove button disable once the selection has
            ' gone.
            HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub

    Private Function CanRemoveAlternateString() As Boolean
        ' CanExecute can be queried before InitializeComponent has created the list box, so a
        ' missing control means nothing can be removed.
        If AlternateStringsListBox Is Nothing Then
            Return False
        End If
        Return AlternateStringsListBox.SelectedIndex >= 0
    End Function

    Private Sub AlternateStringsListBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles AlternateStringsListBox.SelectionChanged
        RemoveAlternateStringCommand.RaiseCanExecuteChanged()
    End Sub
#End Region

    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' A zero Reference marks an output not yet stored; it is captured before saving because
        ' the reference is only assigned afterwards from Settings.DBReference.
        Dim isNew As Boolean = Me.ViewModel.Model.Reference = 0
        Me.ViewModel.Password = Me.SecretPasswordBox.Password
        Me.ViewModel.KeyId = Me.KeyIdPasswordBox.Password
        Me.ViewModel.Model.Settings.AlternateStrings = Me.ViewModel.AlternateStrings.ToList()
        Me.ViewModel.Model.Settings.Gateways = Me.ViewModel.Gateways.ToList()

        Try
            ' If validation throws, its message is shown and the method returns without saving,
            ' leaving the dialog open with the user's edits.
            Me.ViewModel.Model.Settings.ValidateSettings()
        Catch ex As Exception
            HelperWpf.TopMostMessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return
        End Try

        Try
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(Me.ViewModel.Model.Station.StationId, Me.ViewModel.Model.OutputType, Me.ViewModel.Model.Settings, Nothing)
            If isNew Then
                ' A new output takes the database reference produced by the write and is then
                ' added to its station, so the station only gains outputs that were stored.
                Me.ViewModel.Model.Reference = Me.ViewModel.Model.Settings.DBReference
                Me.ViewModel.Model.Station.AddOutput(Me.ViewModel.Model)
            End If
            ' Setting DialogResult closes the modal window; on failure it is never set, so the
            ' window stays open after the error is reported.
            Me.DialogResult = True
        Catch ex As Exception
            DebugCode.ReportError(My.Resources.OCPResources.SavingTheOutputSettingsErrorText, ex, False)
        End Try
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then
            ' This fixes the background being black by default.
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub


#Region "Gateways"
    Public Property SelectedGateway As DsgInfo
        Get
            Return _SelectedGateway
        End Get
        Set(value As DsgInfo)
            ' Selecting a different gateway re-evaluates RemoveHostCommand so its button follows
            ' the selection.
            If _SelectedGateway Is Nothing OrElse Not _SelectedGateway.Equals(value) Then
                _SelectedGateway = value
                NotifyPropertyChanged(NameOf(SelectedGateway))
                RemoveHostCommand.RaiseCanExecuteChanged()
            End If
        End Set
    End Property
    Private _SelectedGateway As DsgInfo

    ''' <summary>
    ''' The gateway to remove arrives as the command parameter, and the command is disabled when
    ''' that parameter is Nothing.
    ''' </summary>
    Public ReadOnly Property RemoveHostCommand As New Prism.Commands.DelegateCommand(Of DsgInfo)(AddressOf RemoveHost, AddressOf CanRemoveHost)
    Private Function CanRemoveHost(item As DsgInfo) As Boolean
        Return item IsNot Nothing
    End Function
    Private Sub RemoveHost(item As DsgInfo)
        Me.ViewModel.Gateways.Remove(item)
    End Sub

    Private Sub AddHostButton_Click(sender As Object, e As RoutedEventArgs) Handles AddHostButton.Click
        ' A blank DsgInfo is appended for the user to fill in; it is only copied into the settings
        ' and validated when OK is clicked.
        Me.ViewModel.Gateways.Add(New DsgInfo)
    End Sub
#End Region

End Class
