' Dialog for editing one output's settings through a GaldeLioOutputSettingsViewModel. Setting the
' view model picks the output's icon and records whether the output is new, meaning its Reference
' is 0. OK validates the settings first, then writes them asynchronously to OCP storage. For a new
' output it then copies the stored reference back and adds the output to its station, and only
' after that closes with DialogResult True. A validation failure shows a warning, and a save
' failure goes to ReportError; in both cases the window stays open.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports GaldeLio.Common6.HelperWpf
Imports GaldeLio.Common6.UI

Public Class GaldeLioOutputSettingsWindow
    Implements ComponentModel.INotifyPropertyChanged


    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Friend Overloads Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
    End Sub
    Private _loaded As Boolean
    Private _isNew As Boolean

    Public Property ViewModel As GaldeLioOutputSettingsViewModel
        Get
            Return _ViewModel
        End Get
        Set(value As GaldeLioOutputSettingsViewModel)
            If _ViewModel Is Nothing OrElse Not _ViewModel.Equals(value) Then
                _ViewModel = value
                NotifyPropertyChanged("ViewModel")

                ' The icon is taken again for each new view model. _isNew is fixed from Reference
                ' at this moment, so a Reference of 0 here decides whether OK later adds the
                ' output to the station.
                OutputIcon = OCPFN.GetOutputIcon(ViewModel.Model, Me)
                _isNew = _ViewModel.Model.Reference = 0

            End If
        End Set
    End Property
    Private _ViewModel As GaldeLioOutputSettingsViewModel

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
    Private _OutputIcon As ImageSource

    Public ReadOnly Property OutputDescription As String
        Get
            If ViewModel IsNot Nothing Then
                ' The description comes from the enum description of the view model's OutputType.
                ' An empty string is returned while no view model is set.
                Return EnumFunctions.EnumDescription(ViewModel.OutputType)
            Else
                Return ""
            End If
        End Get
    End Property

    Sub New(ByVal vm As GaldeLioOutputSettingsViewModel)
        InitializeComponent()
        ViewModel = vm

    End Sub

    Private Sub OutputSettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetFrameworkElementCulture(Me)
        RemoveWindowControlBoxes(Me)
        _loaded = True
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CancelButton.Click
        Try
            ' In WPF, setting DialogResult closes a window shown with ShowDialog. Any exception
            ' raised by that assignment is swallowed here.
            DialogResult = False
        Catch ex As Exception

        End Try
    End Sub


    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' The background hook is installed only under the dark theme. It comes after the base
        ' call, when the window handle exists.
        If GaldeLio.Common6.UI.TelerikMethods.Current.IsDarkTheme Then
            GaldeLio.Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        End If

    End Sub

    Private Async Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles OkButton.Click
        Try
            ' ValidateSettings reports a problem by throwing. Its message is shown and the handler
            ' exits before anything is written.
            ViewModel.Model.Settings.ValidateSettings()
        Catch ex As Exception
            HelperWpf.TopMostMessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub

        End Try

        Try
            ' The write comes first, then the DBReference is read from the settings, then the
            ' output is added to the station. If the write throws, Reference and the station's
            ' outputs are left untouched.
            Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(ViewModel.Model.Station.StationId, ViewModel.Model.OutputType, ViewModel.Model.Settings, Nothing)

            If _isNew Then
                ViewModel.Model.Reference = ViewModel.Model.Settings.DBReference
                ViewModel.Model.Station.AddOutput(ViewModel.Model)
            End If

            ' Only reached after a successful save. On a failure the catch reports the error and
            ' the dialog stays open for another attempt.
            DialogResult = True

        Catch ex As Exception
            ReportError(My.Resources.OCPResources.SavingTheOutputSettingsErrorText, ex, False)

        End Try
    End Sub

End Class
