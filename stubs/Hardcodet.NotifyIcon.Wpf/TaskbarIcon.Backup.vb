Imports System.Windows
' Stand-in for Hardcodet's WPF NotifyIcon (not served here): a tray icon element over the Windows
' Forms NotifyIcon, with the standard application icon. A double-click runs DoubleClickCommand, a
' right-click opens the element's ContextMenu, and balloons are the NotifyIcon's.
<Assembly: Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>
Namespace Global.Hardcodet.Wpf.TaskbarNotification
  Public Enum BalloonIcon
    None
    Info
    Warning
    [Error]
  End Enum

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Public Shared ReadOnly IconSourceProperty As DependencyProperty = DependencyProperty.Register(NameOf(IconSource), GetType(Media.ImageSource), GetType(TaskbarIcon))
    Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(DoubleClickCommand), GetType(Input.ICommand), GetType(TaskbarIcon))

    Private _notifyIcon As System.Windows.Forms.NotifyIcon

    Public Sub New()
      AddHandler Loaded, Sub() CreateNotifyIcon()
    End Sub

    Private Sub CreateNotifyIcon()
      If _notifyIcon IsNot Nothing Then Return
      _notifyIcon = New System.Windows.Forms.NotifyIcon With {.Icon = System.Drawing.SystemIcons.Application, .Text = Left(If(ToolTipText, ""), 63), .Visible = True}
      AddHandler _notifyIcon.DoubleClick, Sub()
                                            If DoubleClickCommand?.CanExecute(Nothing) Then DoubleClickCommand.Execute(Nothing)
                                          End Sub
      AddHandler _notifyIcon.MouseUp, Sub(s, e)
                                        If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso ContextMenu IsNot Nothing Then
                                          ContextMenu.DataContext = DataContext
                                          ContextMenu.IsOpen = True
                                        End If
                                      End Sub
    End Sub

    Public Property IconSource As Media.ImageSource
      Get
        Return CType(GetValue(IconSourceProperty), Media.ImageSource)
      End Get
      Set(value As Media.ImageSource)
        SetValue(IconSourceProperty, value)
      End Set
    End Property

    Public Property DoubleClickCommand As Input.ICommand
      Get
        Return CType(GetValue(DoubleClickCommandProperty), Input.ICommand)
      End Get
      Set(value As Input.ICommand)
        SetValue(DoubleClickCommandProperty, value)
      End Set
    End Property

    Private _ToolTipText As String
    Public Property ToolTipText As String
      Get
        Return _ToolTipText
      End Get
      Set(value As String)
        _ToolTipText = value
        If _notifyIcon IsNot Nothing Then _notifyIcon.Text = Left(If(value, ""), 63)
      End Set
    End Property

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      CreateNotifyIcon()
      _notifyIcon.ShowBalloonTip(5000, title, message, CType(symbol, System.Windows.Forms.ToolTipIcon))
    End Sub

    Public Sub HideBalloonTip()
      If _notifyIcon IsNot Nothing Then
        _notifyIcon.Visible = False
        _notifyIcon.Visible = True
      End If
    End Sub

    Public Sub ResetBalloonCloseTimer()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      If _notifyIcon IsNot Nothing Then
        _notifyIcon.Visible = False
        _notifyIcon.Dispose()
        _notifyIcon = Nothing
      End If
    End Sub
  End Class
End Namespace
