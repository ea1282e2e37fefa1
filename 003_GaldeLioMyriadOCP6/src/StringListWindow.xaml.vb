' Shows a modal dialog for editing a list of strings and reports back through Items, IsEdited and
' DialogResult. The constructor copies the caller's list into an observable collection. Add and
' Remove commands change that collection. Each change marks the dialog as edited and re-evaluates
' every command's CanExecute through HelperWpf. Text box and list box events keep the command
' states current.
Imports Prism.Commands
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports GaldeLio.Common6.UI
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Threading

Public Class StringListWindow
    Inherits Window
    Implements INotifyPropertyChanged

    ''' <summary> Raised when a property on this object has a new value. </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary> Raises this object's PropertyChanged event. </summary>
    ''' <param name="propName"> The property that has a new value. </param>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Sub New(items As IList(Of String))
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If items IsNot Nothing Then
            ' The items are copied, so edits change only the window's collection and never the
            ' caller's list.
            If items.Any Then Me.Items = New ObservableCollection(Of String)(items)
        End If
        ' Replacing Items clears the old collection, which raises CollectionChanged and sets
        ' IsEdited, so the flag is reset here after construction.
        Me.IsEdited = False
    End Sub

    Private WithEvents _Items As New ObservableCollection(Of String)
    Public Property Items As ObservableCollection(Of String)
        Get
            Return _Items
        End Get
        Set(ByVal value As ObservableCollection(Of String))
            ' A collection that is already held is ignored. Otherwise the old collection is
            ' cleared while it is still hooked, and WithEvents then moves the CollectionChanged
            ' handler to the new one.
            If _Items Is Nothing OrElse Not _Items.Equals(value) Then
                _Items?.Clear()
                _Items = value
                NotifyPropertyChanged("Items")
            End If
        End Set
    End Property

    Private _IsEdited As Boolean
    Public Property IsEdited As Boolean
        Get
            Return _IsEdited
        End Get
        Set(ByVal value As Boolean)
            If Not _IsEdited.Equals(value) Then
                _IsEdited = value
                NotifyPropertyChanged("IsEdited")
            End If
        End Set
    End Property

    ''' <summary>
    ''' CanAddWord only rejects blank text, and AddWord itself rejects duplicates.
    ''' </summary>
    Private _AddCommand As New DelegateCommand(AddressOf AddWord, AddressOf CanAddWord)
    Public ReadOnly Property AddCommand As DelegateCommand
        Get
            Return _AddCommand
        End Get
    End Property
    Private Sub AddWord()
        ' Duplicates are compared case-insensitively: with "Apple" listed, adding "apple" does
        ' nothing and leaves the text in the box.
        If Not Items.Contains(AddTextbox.Text, StringComparer.InvariantCultureIgnoreCase) Then
            Me.Items.Add(Me.AddTextbox.Text)
            Me.AddTextbox.Text = ""
            HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub
    Private Function CanAddWord() As Boolean
        Return Not String.IsNullOrWhiteSpace(Me.AddTextbox.Text)
    End Function

    Private _RemoveCommand As New DelegateCommand(AddressOf RemoveWord, AddressOf CanRemoveWord)
    Public ReadOnly Property RemoveCommand As DelegateCommand
        Get
            Return _RemoveCommand
        End Get
    End Property
    Private Sub RemoveWord()
        If Me.ItemsListbox.SelectedIndex >= 0 Then
            ' Remove uses default, case-sensitive equality and removes the first matching entry.
            Items.Remove(CStr(Me.ItemsListbox.SelectedItem))
            HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub
    Private Function CanRemoveWord() As Boolean
        ' The command is disabled unless the list has entries and one of them is selected.
        Return Items.Any AndAlso ItemsListbox.SelectedIndex >= 0
    End Function

    Private Sub AddTextbox_TextChanged(sender As Object, e As TextChangedEventArgs) Handles AddTextbox.TextChanged
        HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
    End Sub

    Private Sub _Items_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _Items.CollectionChanged
        HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
        ' Any change sets the flag, even an add that a later remove undoes.
        Me.IsEdited = True
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Setting DialogResult closes a window opened with ShowDialog and becomes that call's
        ' return value.
        Me.DialogResult = True
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
    End Sub

    Private Sub AddTextbox_KeyUp(sender As Object, e As KeyEventArgs) Handles AddTextbox.KeyUp
        ' The CanExecute check keeps Enter from adding blank text.
        If e.Key = Key.Enter AndAlso AddCommand.CanExecute Then Me.AddCommand.Execute()
    End Sub

    Private Sub ItemsListbox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ItemsListbox.SelectionChanged
        If Me.ItemsListbox.SelectedItem IsNot Nothing Then
            ' Copying the selection into the text box raises TextChanged, which refreshes the
            ' commands. Adding it unchanged is refused as a duplicate.
            Me.AddTextbox.Text = CStr(Me.ItemsListbox.SelectedItem)
        End If
        Me.RemoveCommand.RaiseCanExecuteChanged()
    End Sub

    Private Sub StringListWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Without this, WPF formats bound values with its default language rather than the current
        ' thread culture.
        Me.Language = XmlLanguage.GetLanguage(Thread.CurrentThread.CurrentCulture.Name)
        HelperWpf.RemoveWindowControlBoxes(Me)
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' This runs after the native window handle is created and before the window is shown.
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub
End Class
