' Stand-in for Hardcodet's WPF tray icon (not served here): a Windows Forms NotifyIcon showing the
' IconSource (else the program's own icon), the tooltip and balloon tips; a double-click runs
' DoubleClickCommand and the chosen click opens the element's ContextMenu.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media

<Assembly: System.Windows.Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Public Shared ReadOnly IconSourceProperty As DependencyProperty = DependencyProperty.Register(NameOf(IconSource), GetType(ImageSource), GetType(TaskbarIcon),
      New PropertyMetadata(Nothing, Sub(d, e) DirectCast(d, TaskbarIcon).LoadIcon(TryCast(e.NewValue, ImageSource))))
    Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(DoubleClickCommand), GetType(ICommand), GetType(TaskbarIcon))

    Private ReadOnly _NotifyIcon As New System.Windows.Forms.NotifyIcon

    Public Property MenuActivation As PopupActivationMode = PopupActivationMode.RightClick

    Public Sub New()
      AddHandler _NotifyIcon.MouseUp, AddressOf NotifyIcon_MouseUp
      AddHandler _NotifyIcon.DoubleClick, Sub()
                                            ' Runs with a null parameter; Hardcodet passes
                                            ' DoubleClickCommandParameter and targets
                                            ' DoubleClickCommandTarget, neither of which is here.
                                            If DoubleClickCommand?.CanExecute(Nothing) Then DoubleClickCommand.Execute(Nothing)
                                          End Sub
      AddHandler Loaded, AddressOf ShowNotifyIcon
    End Sub

    Private Sub ShowNotifyIcon(sender As Object, e As RoutedEventArgs)
      Try
        If _NotifyIcon.Icon Is Nothing Then _NotifyIcon.Icon = System.Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetEntryAssembly().Location)
      Catch ex As Exception
        Trace.WriteLine($"Tray icon not available: {ex.Message}")
      End Try
      ' Visibility is read only when the element loads; Hardcodet also adds or removes the tray
      ' icon whenever Visibility changes later.
      _NotifyIcon.Visible = Visibility = Visibility.Visible
    End Sub

    Public Property IconSource As ImageSource
      Get
        Return CType(GetValue(IconSourceProperty), ImageSource)
      End Get
      Set(value As ImageSource)
        SetValue(IconSourceProperty, value)
      End Set
    End Property

    Private Sub LoadIcon(value As ImageSource)
      If value Is Nothing Then Return
      Try
        Dim resource = Application.GetResourceStream(New Uri(value.ToString(), UriKind.RelativeOrAbsolute))
        If resource IsNot Nothing Then _NotifyIcon.Icon = New System.Drawing.Icon(resource.Stream)
      Catch ex As Exception
        Trace.WriteLine($"Tray icon '{value}' could not be loaded: {ex.Message}")
      End Try
    End Sub

    Public Property DoubleClickCommand As ICommand
      Get
        Return CType(GetValue(DoubleClickCommandProperty), ICommand)
      End Get
      Set(value As ICommand)
        SetValue(DoubleClickCommandProperty, value)
      End Set
    End Property

    Public Property ToolTipText As String
      Get
        Return _NotifyIcon.Text
      End Get
      Set(value As String)
        _NotifyIcon.Text = If(value?.Length > 63, value.Substring(0, 63), value)
      End Set
    End Property

    Private Sub NotifyIcon_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
      Dim wanted = If(e.Button = System.Windows.Forms.MouseButtons.Right, PopupActivationMode.RightClick, PopupActivationMode.LeftClick)
      If ContextMenu Is Nothing OrElse (MenuActivation <> wanted AndAlso MenuActivation <> PopupActivationMode.LeftOrRightClick) Then Return
      ContextMenu.DataContext = DataContext
      ContextMenu.PlacementTarget = Me
      ContextMenu.Placement = PlacementMode.MousePoint
      ContextMenu.IsOpen = True
    End Sub

    Public Sub ShowBalloonTip(title As String, message As String, icon As BalloonIcon)
      _NotifyIcon.ShowBalloonTip(5000, title, message, CType(icon, System.Windows.Forms.ToolTipIcon))
    End Sub

    ''' <summary>The NotifyIcon has no call to hide a balloon: hiding and showing the icon closes it.</summary>
    Public Sub HideBalloonTip()
      If _NotifyIcon.Visible Then
        _NotifyIcon.Visible = False
        _NotifyIcon.Visible = True
      End If
    End Sub

    ''' <summary>
    ''' Empty body, so this does nothing; in Hardcodet it resets the close timeout of a custom
    ''' balloon so that the balloon stays open.
    ''' </summary>
    Public Sub ResetBalloonCloseTimer()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      _NotifyIcon.Visible = False
      _NotifyIcon.Dispose()
    End Sub

  End Class

End Namespace
