' Hosts a now-playing control in a window for one station and exposes the database as a bindable
' property. The constructor stores the database and the station. Once the window has loaded, it
' removes its control boxes, applies the culture, hands the station to the control and starts it.
' Pressing Escape, or the control raising its SendUpdate event, closes the window.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports GaldeLio.MyriadDatabaseCore6

Public Class NowPlayingWindow
    Implements INotifyPropertyChanged

    Private ReadOnly _station As OCP.OCPStation
	Private _MyriadDatabase As MyriadDatabase
	Public Property MyriadDatabase() As MyriadDatabase
		Get
			Return _MyriadDatabase
		End Get
		Set(ByVal value As MyriadDatabase)
			' Raises PropertyChanged only when the value differs. Checking for Nothing first
			' avoids calling Equals on an empty field, so any assignment while the field is
			' Nothing notifies.
			If _MyriadDatabase Is Nothing OrElse Not _MyriadDatabase.Equals(value) Then
				_MyriadDatabase = value
				NotifyPropertyChanged("MyriadDatabase")
			End If
		End Set
	End Property

    Public Sub New(database As MyriadDatabase, station As OCP.OCPStation)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyriadDatabase = database
        _station = station

    End Sub
	''' <summary>
	''' Runs after the window's native source is created, and applies the background hook only under
	''' a dark theme.
	''' </summary>
	Protected Overrides Sub OnSourceInitialized(e As EventArgs)
		MyBase.OnSourceInitialized(e)
		If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
			Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
		End If
	End Sub
	Private Sub NowPlayingWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

		Call HelperWpf.RemoveWindowControlBoxes(Me)
		Call HelperWpf.SetFrameworkElementCulture(Me)

		' Assigns the station before starting the control, so startup sees the station that was
		' passed to the constructor.
		NowPlayingControl.ActiveStation = _station
		NowPlayingControl.DoStartup()

	End Sub

    Private Sub NowPlayingWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed

    End Sub

    Private Sub NowPlayingWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                Close()
                Exit Select
        End Select

    End Sub

    Private Sub NowPlayingControl_SendUpdate(sender As Object, e As EventArgs) Handles NowPlayingControl.SendUpdate

        Close()

    End Sub

	' === PropertyChanged events and methods ==============================================================================================================

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
	End Sub

End Class
