' Shows the body of an OutputStatus and, when that body is HTML, renders it in a WebView2 browser
' control built in code. Setting UpdateStatus, first done in the constructor, classifies the body
' by its leading text into TextType. After the first render, OnContentRendered checks the registry
' for the WebView2 runtime and sets WebView2IsMissing, then creates the browser and navigates it
' to the body. Closing disposes the browser if one was created.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6.Outputs
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf

Public Class UpdateStatusWindow
    Implements INotifyPropertyChanged

    Public Enum TextTypeEnum
        Plain = 0
        Html = 1
        Xml = 2
        Json = 3
    End Enum

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Private _browserInitialised As Boolean
    Private WithEvents _webView2 As WebView2

#Region " Initialisation "

    Sub New(status As OutputStatus)
        ' This call is required by the designer.
        InitializeComponent()
        UpdateStatus = status
    End Sub

#End Region

#Region " Properties and Variables "

    Private _Status As OutputStatus
    Public Property UpdateStatus As OutputStatus
        Get
            Return _Status
        End Get
        Set(value As OutputStatus)
            ' A null stored status always accepts the new value, even another null, so the first
            ' assignment always raises the change and recomputes TextType.
            If _Status Is Nothing OrElse Not _Status.Equals(value) Then
                _Status = value
                NotifyPropertyChanged(NameOf(UpdateStatus))
                ' TextType depends on the body, so it is recomputed every time the status actually
                ' changes.
                SetTextType()
            End If
        End Set
    End Property

    Private _TextType As TextTypeEnum = TextTypeEnum.Plain
    Public Property TextType As TextTypeEnum
        Get
            Return _TextType
        End Get
        Set(value As TextTypeEnum)
            If Not _TextType.Equals(value) Then
                _TextType = value
                NotifyPropertyChanged(NameOf(TextType))
            End If
        End Set
    End Property

    Private _WebView2IsMissing As Boolean
    Public Property WebView2IsMissing As Boolean
        Get
            Return _WebView2IsMissing
        End Get
        Set(value As Boolean)
            If Not _WebView2IsMissing.Equals(value) Then
                _WebView2IsMissing = value
                NotifyPropertyChanged(NameOf(WebView2IsMissing))
            End If
        End Set
    End Property

#End Region

#Region " Event Handlers"

    Private Sub UpdateStatusWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Binds XAML formatting (dates, numbers in bindings) to the thread's current culture
        ' instead of the WPF default of en-US.
        Language = Markup.XmlLanguage.GetLanguage(Thread.CurrentThread.CurrentCulture.Name)
        HelperWpf.RemoveWindowControlBoxes(Me)
    End Sub

    Private Sub CheckWebView2IsInstalled()
        Dim isInstalled As Boolean
        ' Looks in the per-user hive first and falls back to the 32-bit view of the machine hive;
        ' finding either key counts as installed.
        isInstalled = CalriDex.KeyExists(CalriDex.HiveConstants.HKEY_CURRENT_USER, "SOFTWARE\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}")
        If Not isInstalled Then
            isInstalled = CalriDex.KeyExists(CalriDex.HiveConstants.HKEY_LOCAL_MACHINE, "SOFTWARE\WOW6432Node\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}")
        End If
        WebView2IsMissing = Not isInstalled
    End Sub

    Private Sub SetTextType()
        ' Classification is by prefix only, compared case-insensitively: "<!DOCTYPE html>..." and
        ' "<HTML>..." give Html, "<?xml version=..." gives Xml, but "<?xml" without the trailing
        ' space, or a body with leading whitespace, gives Plain.
        If String.IsNullOrWhiteSpace(UpdateStatus?.Body) Then
            TextType = TextTypeEnum.Plain
        ElseIf UpdateStatus.Body.StartsWith("<!doctype", StringComparison.InvariantCultureIgnoreCase) Then
            TextType = TextTypeEnum.Html
        ElseIf UpdateStatus.Body.StartsWith("<html>", StringComparison.InvariantCultureIgnoreCase) Then
            TextType = TextTypeEnum.Html
        ElseIf UpdateStatus.Body.StartsWith("<?xml ", StringComparison.InvariantCultureIgnoreCase) Then
            TextType = TextTypeEnum.Xml
        Else
            TextType = TextTypeEnum.Plain
        End If
    End Sub

    Private Sub UpdateStatusWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The null-conditional is needed because the browser only exists once OnContentRendered
        ' has run.
        _webView2?.Dispose()
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' DARKMODE
        If TelerikMethods.Current.IsDarkTheme Then
            ' The background hook is applied only in the dark theme, after the window handle
            ' exists.
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    Private Sub WebView2DownloadLink_Click(sender As Object, e As RoutedEventArgs) Handles WebView2DownloadLink.Click
        Try
            ' Any failure to open the link is swallowed, so clicking never raises to the user.
            Process.Start(WebView2DownloadLink.NavigateUri.ToString)
        Catch ex As Exception
            'Ignore error
        End Try
    End Sub

#End Region

#Region " Functions "

#End Region

#Region " WebView2 Methods"

    Private Async Function InitialiseBrowserAsync() As Task
        If Not _browserInitialised Then
            ' A new control is created on each call while _browserInitialised is false; that flag
            ' is only set after a successful navigation.
            _webView2 = New WebView2
            ' Private mode plus a fixed folder under the temp path keeps browser data out of the
            ' user's profile.
            Dim userDataFolder As String = System.IO.Path.Combine(
                System.IO.Path.GetTempPath(), "BROCP6")

            ' CreationProperties must be in place before the core is created, so they are set
            ' inside a BeginInit/EndInit pair.
            _webView2.BeginInit()
            _webView2.CreationProperties = New CoreWebView2CreationProperties() With
                {
                    .IsInPrivateModeEnabled = True,
                    .UserDataFolder = userDataFolder
                }
            _webView2.EndInit()
            ' The browser is placed in row 1 of BrowserGrid.
            Grid.SetRow(_webView2, 1)
            BrowserGrid.Children.Add(_webView2)

            ' Only Html bodies are loaded; for Plain or Xml the control is still added to the grid
            ' but stays empty.
            If Not String.IsNullOrWhiteSpace(UpdateStatus?.Body) And TextType = TextTypeEnum.Html Then
                Try
                    ' Initialisation uses the CreationProperties set above, so the private mode
                    ' and data folder apply.
                    Await _webView2.EnsureCoreWebView2Async(Nothing, Nothing)
                    _webView2.NavigateToString(UpdateStatus.Body)
                    _browserInitialised = True
                Catch ex As Exception
                    ' WebView2 Runtime not installed or failed to initialize
                    ' The window will still be functional, just without the browser control displaying content
                End Try
            End If
        End If
    End Function

#End Region

#Region " Overrides "

    Protected Overrides Async Sub OnContentRendered(e As EventArgs)
        MyBase.OnContentRendered(e)
        CheckWebView2IsInstalled()
        ' Runs after the first render so the window is visible before the browser is created, and
        ' WebView2IsMissing is already set by then.
        Await InitialiseBrowserAsync
    End Sub

#End Region

End Class
