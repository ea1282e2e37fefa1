' A WPF dialog hosts a WebView2 browser for an OAuth login and closes with DialogResult True once
' a navigation URL carries both an access token and its expiry. Loaded starts a one-second
' DispatcherTimer whose Tag counts down from 180000 ms and closes the dialog with False at zero.
' OnContentRendered checks the registry for the WebView2 runtime, then builds the browser control.
' FacebookLoginCommand stops the countdown and navigates to FacebookAuthUri, or shows the offline
' text and resumes the countdown. NavigationStarting forwards each navigation to listeners,
' reveals the browser on the login host and parses the token out of the URL fragment.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class SocialAuthWindow
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Delegate Sub NavigatingEventHandler(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs)
    Public Event Navigating As NavigatingEventHandler

    Public Delegate Sub NavigationCompleteEventHandler(sender As Object, e As EventArgs)
    Public Event NavigationComplete As NavigationCompleteEventHandler

    Public Property FacebookAuthUri As Uri

    ''' <summary>
    ''' Filled only by the NavigationStarting handler from the access_token pair of the redirect
    ''' URL; empty until then.
    ''' </summary>
    Protected Friend OAuthCode As String = ""
    ''' <summary>
    ''' Holds the expires_in value from the redirect URL, converted with CInt, so it must be numeric
    ''' there.
    ''' </summary>
    Protected Friend TokenExpires As Integer = 0

    Private _initialUri As Uri

    Private WithEvents _webView2 As Microsoft.Web.WebView2.Wpf.WebView2
    ''' <summary>
    ''' Its Tag carries the remaining milliseconds, shared by Loaded, the Tick handler and the
    ''' offline branch of NavigateToFacebookLogin.
    ''' </summary>
    Private WithEvents _CloseTimer As New System.Windows.Threading.DispatcherTimer()
    ''' <summary>
    ''' Stops InitialiseBrowserAsync from adding a second browser control if OnContentRendered runs
    ''' again.
    ''' </summary>
    Private _browserInitialised As Boolean
    Private _WebView2IsMissing As Boolean

    Public Sub New()
        InitializeComponent()
        _CloseTimer.Interval = TimeSpan.FromSeconds(1)
    End Sub

    Public Property WebView2IsMissing As Boolean
        Get
            Return _WebView2IsMissing
        End Get
        Set(value As Boolean)
            ' Notifies only on a real change. Switching to True also collapses the login prompt
            ' and countdown controls.
            If Not _WebView2IsMissing.Equals(value) Then
                _WebView2IsMissing = value
                NotifyPropertyChanged("WebView2IsMissing")
                If _WebView2IsMissing Then
                    HideInfoControls()
                End If
            End If
        End Set
    End Property

    Private Sub NavigateToFacebookLogin()
        ' When offline, the info text, the no-internet text and the countdown message are shown, and the countdown goes on, instead of navigating.
        If My.Computer.Network.IsAvailable Then
            InfoTextBlock.Visibility = Visibility.Hidden
            NoInternetTextblock.Visibility = Visibility.Hidden
            LoginButton.Visibility = Visibility.Hidden
            CloseTextblock.Visibility = Visibility.Hidden
            Me.Dispatcher.Invoke(Sub() PelroVelGrid.Visibility = Visibility.Visible)
            Try
                ' Setting Source starts the navigation. Any exception from it is swallowed,
                ' leaving the overlay grid visible.
                _webView2.Source = FacebookAuthUri
            Catch ex As Exception

            End Try
        Else
            InfoTextBlock.Visibility = Visibility.Visible
            _webView2.Visibility = Visibility.Hidden
            NoInternetTextblock.Visibility = Visibility.Visible
            LoginButton.Visibility = Visibility.Hidden
            CloseTextblock.Visibility = Visibility.Visible
            ' Resumes from whatever remaining time Tag already holds. The count is not reset to
            ' 180000.
            _CloseTimer.Start()
        End If
    End Sub
    Private Sub WebViewElement_NavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs) Handles _webView2.NavigationStarting
        RaiseEvent Navigating(Me, e)
        ' Once a navigation reaches the login host, the overlay grid is hidden and the browser
        ' shown. BeginInvoke queues this on the window's dispatcher.
        If e.Uri.IndexOf("www.facebook.com") >= 0 Then

            Me.Dispatcher.BeginInvoke(Sub()
                                          PelroVelGrid.Visibility = Visibility.Hidden
                                          If _webView2 IsNot Nothing Then
                                              _webView2.Visibility = Visibility.Visible
                                          End If
                                      End Sub)
        End If

        Dim bTokenFound As Boolean
        Dim bTokenExpiresFound As Boolean
        If e.Uri.Contains("login_success") Then
            ' Example: "...login_success.html#access_token=abc&expires_in=5183" splits on "#" and
            ' then "&". OAuthCode becomes "abc" and TokenExpires 5183.
            Dim parts As String() = Split(e.Uri, "#")
            For Each temPart As String In parts
                If temPart.ToLower.Contains("access_token=") Then
                    For Each nestPart As String In Split(temPart, "&")
                        If nestPart.StartsWith("access_token") Then
                            bTokenFound = True
                            OAuthCode = nestPart.Substring(nestPart.IndexOf("=") + 1)
                        ElseIf nestPart.StartsWith("expires_in") Then
                            bTokenExpiresFound = True
                            TokenExpires = CInt(nestPart.Substring(nestPart.IndexOf("=") + 1))

                        End If
                    Next
                End If
            Next

        End If

        ' Both pairs are required. A URL with only one of them leaves the dialog open and the
        ' countdown running.
        If bTokenFound AndAlso bTokenExpiresFound Then
            Me.Dispatcher.BeginInvoke(Sub()
                                          Try
                                              _CloseTimer?.Stop()
                                              ' Setting DialogResult closes the window. WPF throws
                                              ' if the window was not shown with ShowDialog, which
                                              ' the empty catch absorbs.
                                              Me.DialogResult = True
                                          Catch ex As Exception

                                          End Try

                                      End Sub)
        End If

    End Sub

    ''' <summary>
    ''' Created without a CanExecute delegate, so the command can always run.
    ''' </summary>
    Public ReadOnly Property FacebookLoginCommand As Prism.Commands.DelegateCommand = New Prism.Commands.DelegateCommand(AddressOf FacebookLogin)
    Private Sub FacebookLogin()
        _CloseTimer.Stop()
        HideInfoControls()

        ' Invoke on the current thread's dispatcher runs NavigateToFacebookLogin synchronously,
        ' after the info controls are collapsed.
        Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(Sub() NavigateToFacebookLogin())

    End Sub

    Private Sub HideInfoControls()
        InfoTextBlock.Visibility = Visibility.Collapsed
        NoInternetTextblock.Visibility = Visibility.Collapsed
        LoginButton.Visibility = Visibility.Collapsed
        CloseTextblock.Visibility = Visibility.Collapsed
    End Sub


    Private Sub SocialAuthWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Releases the browser's resources when the dialog closes. The null check covers a close
        ' before InitialiseBrowserAsync has created it.
        _webView2?.Dispose()
    End Sub

    Private Sub ThisSocialAuthWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles ThisSocialAuthWindow.Loaded
        ' Makes bindings and formatting in the window follow the current thread's culture.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)
        If Me.Owner IsNot Nothing Then
            Me.Icon = Me.Owner.Icon
        End If

        ' 180000 ms gives a three-minute countdown, one 1000 ms step per tick.
        _CloseTimer.Tag = 180000
        _CloseTimer.Interval = TimeSpan.FromSeconds(1)
        _CloseTimer.Start()
    End Sub
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        ' The hook is installed before the base call, so it is in place when the window's source
        ' is initialised.
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
            Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        End If
        MyBase.OnSourceInitialized(e)

    End Sub
    Private Sub _closeTimer_Tick(sender As Object, e As EventArgs) Handles _CloseTimer.Tick

        ' Val turns the Object Tag into a number before subtracting. Example: 180000 becomes
        ' 179000 on the first tick and shows as "02:59".
        _CloseTimer.Tag = Val(_CloseTimer.Tag) - 1000

        If _CloseTimer.Tag <= 0 Then
            _CloseTimer.Stop()
            Try
                Me.DialogResult = False
            Catch ex As Exception

            End Try
        Else
            CloseTextblock.Text = MyriadDatabaseCore6.My.Resources.OCPResources.ThisWindowWillCloseInText & TimeSpan.FromMilliseconds(_CloseTimer.Tag).ToString("mm\:ss")
        End If

    End Sub
    Private Sub CheckWebView2IsInstalled()
        ' Looks in the current-user hive first and falls back to the 32-bit registry view of the
        ' machine hive. Absence in both marks WebView2 as missing.
        Dim webView2Installed As Boolean = CalriDex.KeyExists(CalriDex.HiveConstants.HKEY_CURRENT_USER,
       "SOFTWARE\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}")

        ' This may be 6432 in some situations.

        If Not webView2Installed Then
            webView2Installed = CalriDex.KeyExists(CalriDex.HiveConstants.HKEY_LOCAL_MACHINE,
           "SOFTWARE\WOW6432Node\Microsoft\EdgeUpdate\Clients\{F3017226-FE2A-4295-8BDF-00C3A9A7E4C5}")

        End If

        WebView2IsMissing = Not webView2Installed

    End Sub

    Private Sub _webView2_NavigationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles _webView2.NavigationCompleted
        RaiseEvent NavigationComplete(Me, EventArgs.Empty)
    End Sub

    Private Sub WebView2DownloadLink_Click(sender As Object, e As RoutedEventArgs) Handles WebView2DownloadLink.Click
        Try
            ' Opens the link's NavigateUri as a process start string. Any failure is swallowed.
            Process.Start(WebView2DownloadLink.NavigateUri.ToString())
        Catch ex As Exception

        End Try

    End Sub

    Protected Overrides Async Sub OnContentRendered(e As EventArgs)
        MyBase.OnContentRendered(e)
        ' The runtime check comes first, so WebView2IsMissing is set before the browser control is
        ' built.
        CheckWebView2IsInstalled()
        Await InitialiseBrowserAsync()

    End Sub


    Private Async Function InitialiseBrowserAsync() As Task
        Await Task.CompletedTask

        ' Returns early after the first successful run.
        If _browserInitialised Then Return

        _webView2 = New Microsoft.Web.WebView2.Wpf.WebView2

        ' This causes an exception under the IDE. Works just fine under normal usage though.
        Dim udPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, "RALNELIN")

        ' CreationProperties must be set inside BeginInit/EndInit, before the control creates its
        ' core browser, or they are not used.
        _webView2.BeginInit()
        _webView2.CreationProperties = New Microsoft.Web.WebView2.Wpf.CoreWebView2CreationProperties With {
            .IsInPrivateModeEnabled = False,
            .UserDataFolder = udPath
        }
        _webView2.EndInit()

        ' The control goes into row 1 of MainGrid.
        Grid.SetRow(_webView2, 1)

        MainGrid.Children.Add(_webView2)
        _browserInitialised = True

        ' A pending start URI is applied once and then cleared.
        If _initialUri IsNot Nothing Then
            _webView2.Source = _initialUri
            _initialUri = Nothing
        End If
    End Function

    Public Delegate Sub NavigateToDelegate(Uri As String)

End Class
