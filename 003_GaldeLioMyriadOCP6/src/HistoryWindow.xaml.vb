Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadOCP6.OCP

Public Class HistoryWindow
    Implements INotifyPropertyChanged

#Region " INotifyPropertyChanged "
    ''' <summary>
    ''' Use this event to notify that a property value has changed
    ''' </summary>
    ''' <param name="propName">String name of the property which has changed</param>
    ''' <remarks>Use the function NameOf(Keyword) to get the
    ''' name of the keyword to send as the propName.</remarks>
    Protected Friend Overloads Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

    ''' <summary>
    ''' Activated fires each time the window regains focus; this flag limits the scroll to the
    ''' first activation.
    ''' </summary>
    Private _activatedOnce As Boolean

    Public Sub New(station As OCPStation)
        InitializeComponent()
        Me.Station = station
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' we are going to be changing the appearance of this window to work with dark colours, so hook it in to handle this
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub

    ''' <summary>
    ''' WithEvents rewires the handler whenever Station is assigned, detaching the previous
    ''' station.
    ''' </summary>
    Private WithEvents _Station As OCPStation
    Private Sub _Station_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Station.PropertyChanged
        Select Case e.PropertyName
            Case "Items"
                ' Only an "Items" change is handled; a new collection is copied from the
                ' station and assigned, which raises its own notification.
                Items = New ObjectModel.ObservableCollection(Of RecentOcpItem)(Station.Items)
        End Select
    End Sub

    Public Property Station As OCPStation
        Get
            Return _Station
        End Get
        Set(value As OCPStation)
            ' Assigning the same station again raises no notification.
            If _Station Is Nothing OrElse Not _Station.Equals(value) Then
                _Station = value
                NotifyPropertyChanged("Station")
            End If
        End Set
    End Property

    Private _Items As ObjectModel.ObservableCollection(Of RecentOcpItem)
    Public Property Items As ObjectModel.ObservableCollection(Of RecentOcpItem)
        Get
            Return _Items
        End Get
        Set(value As ObjectModel.ObservableCollection(Of RecentOcpItem))
            If _Items Is Nothing OrElse Not _Items.Equals(value) Then
                _Items = value
                NotifyPropertyChanged("Items")
            End If
        End Set
    End Property

    Private Sub HistoryWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Bindings use the thread's culture instead of the en-US default.
        Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)
    End Sub

    Private Sub HistoryWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If Not _activatedOnce Then
            ' Runs once, so later reactivation does not move the user's scroll position.
            ItemsGridView.ScrollIndexIntoView(ItemsGridView.Items.Count - 1)
            _activatedOnce = True
        End If
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Close rather than DialogResult, so this also works when the window is shown
        ' modelessly.
        Me.Close()
    End Sub
End Class
