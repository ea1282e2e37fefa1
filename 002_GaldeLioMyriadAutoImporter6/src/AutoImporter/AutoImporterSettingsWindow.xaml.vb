' A WPF dialog for editing three settings objects that the caller passes in and exposes as
' change-notifying properties for data binding. When the window's source is initialized under a
' dark theme, it hooks a background handler. On load it applies the thread's UI culture to the
' controls. Pressing OK validates the shared settings, then saves Settings, SharedSettings and
' ToolsSharedSettings in that order, and closes the dialog with a true result only if every save
' succeeds.
Imports System.ComponentModel
Imports System.Windows
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6

Namespace AutoImporter

    Public Class AutoImporterSettingsWindow : Inherits Window : Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Required by INotifyPropertyChanged, allows the class to raise a
        ''' PropertyChanged event
        ''' </summary>
        ''' <param name="propName">Name of the property in the 
        ''' <see cref="System.ComponentModel.PropertyChangedEventArgs"/></param>
        ''' <remarks>In the Property Set, test for changes and then use 
        ''' "NotifyPropertyChanged("Property Name's String")</remarks>
        Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub



        ''' <summary>
        ''' Backing fields, assigned only through the property setters so that PropertyChanged is
        ''' raised for bindings.
        ''' </summary>
        Private _SharedSettings As SharedSettings
        Private _Settings As Settings
        Private _ToolsSharedSettings As MyriadPlayout6.Tools.ToolsSharedSettings


        ''' <summary>
        ''' Each field starts as Nothing, so every assignment here passes the setter's Nothing test
        ''' and raises PropertyChanged, even when the argument itself is Nothing.
        ''' </summary>
        Public Sub New(ByVal sharedSettings As SharedSettings, ByVal settings As Settings, ByVal toolsSharedSettings As MyriadPlayout6.Tools.ToolsSharedSettings)
            ' This call is required by the designer.
            InitializeComponent()

            'Let's start by the variables based on the MainWindow items
            Me.SharedSettings = sharedSettings
            Me.Settings = settings
            Me.ToolsSharedSettings = toolsSharedSettings
        End Sub

        Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
            ' The base call comes first. The background hook is attached only for the dark theme;
            ' otherwise the window keeps its default background.
            MyBase.OnSourceInitialized(e)
            If TelerikMethods.Current.IsDarkTheme Then
                Call BackgroundColourManager.HookWindowForBackground(Me)
            End If
        End Sub

        Private Sub AutoImporterSettingsWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

            'Set the current thread UI culture in order to make the controls bind correctly
            HelperWpf.SetFrameworkElementCulture(Me)
        End Sub

        Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

            ' If validation reports anything other than NoIssues, the handler does nothing and the
            ' dialog stays open.
            If _SharedSettings.ValidateSettings(SharedSettings.LoadProfileReportingLevelFlags.dialog, False) = SharedSettings.ValidateSettingsResponse.NoIssues Then
                ' A Nothing Settings skips its save. A failed Settings save ends the handler
                ' without a message here, and the other two objects are not saved.
                If Settings Is Nothing OrElse Settings.SaveProfile() Then
                    ' By this point Settings has already been saved, so a failure here leaves the
                    ' earlier save in place while the dialog stays open.
                    If Not SharedSettings.SaveProfile() Then
                        MessageBox.Show(MyriadDatabaseCore6.My.Resources.DatabaseResources.FileLocationsCouldNotBeSavedText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    If Not ToolsSharedSettings.SaveProfile() Then
                        MessageBox.Show(MyriadDatabaseCore6.My.Resources.DatabaseResources.ToolsSharedSettingsCouldNotBeSavedText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' Setting DialogResult closes the window and makes ShowDialog return True.
                    DialogResult = True
                End If
            End If

        End Sub

#Region "Properties"

        Public Property SharedSettings As SharedSettings
            Get
                Return _SharedSettings
            End Get
            Set(value As SharedSettings)
                ' The same change test is used in all three setters: a value is stored and
                ' announced when the field is Nothing or Equals reports a difference, so
                ' re-assigning an equal object raises no event.
                If _SharedSettings Is Nothing OrElse Not _SharedSettings.Equals(value) Then
                    _SharedSettings = value
                    Call NotifyPropertyChanged("SharedSettings")
                End If
            End Set
        End Property

        Public Property Settings As Settings
            Get
                Return _Settings
            End Get
            Set(value As Settings)
                If _Settings Is Nothing OrElse Not _Settings.Equals(value) Then
                    _Settings = value
                    Call NotifyPropertyChanged("Settings")
                End If
            End Set
        End Property

        Public Property ToolsSharedSettings As MyriadPlayout6.Tools.ToolsSharedSettings
            Get
                Return _ToolsSharedSettings
            End Get
            Set(value As MyriadPlayout6.Tools.ToolsSharedSettings)
                If _ToolsSharedSettings Is Nothing OrElse Not _ToolsSharedSettings.Equals(value) Then
                    _ToolsSharedSettings = value
                    Call NotifyPropertyChanged("ToolsSharedSettings")
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
