' Stand-in for Hardcodet.NotifyIcon.Wpf's TaskbarIcon (not served here): an element in the window that
' puts the program's icon in the notification area (through the Windows Forms NotifyIcon), with the
' tooltip text, balloon tips, and its ContextMenu on a right click.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Private _NotifyIcon As System.Windows.Forms.NotifyIcon
    Private _ToolTipText As String

    Public Property IconSource As ImageSource

    Public Property ToolTipText As String
      Get
        Return _ToolTipText
      End Get
      Set(value As String)
        _ToolTipText = value
        If _NotifyIcon IsNot Nothing Then _NotifyIcon.Text = Left(If(value, ""), 63)
      End Set
    End Property

    Public Sub New()
      AddHandler Loaded, AddressOf CreateNotifyIcon
    End Sub

    ''' <summary>The icon is the program's own (its exe's icon).</summary>
    Private Sub CreateNotifyIcon(sender As Object, e As RoutedEventArgs)
      If _NotifyIcon IsNot Nothing Then Return
      Try
        _NotifyIcon = New System.Windows.Forms.NotifyIcon With {
          .Icon = System.Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetEntryAssembly().Location),
          .Text = Left(If(_ToolTipText, ""), 63), .Visible = True}
        AddHandler _NotifyIcon.MouseUp, Sub(s, args)
                                          If args.Button = System.Windows.Forms.MouseButtons.Right AndAlso ContextMenu IsNot Nothing Then
                                            ContextMenu.DataContext = DataContext
                                            ContextMenu.PlacementTarget = Me
                                            ContextMenu.Placement = PlacementMode.MousePoint
                                            ContextMenu.IsOpen = True
                                          End If
                                        End Sub
      Catch ex As Exception
        Trace.WriteLine($"Tray icon not available: {ex.Message}")
      End Try
    End Sub

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      If _NotifyIcon Is Nothing Then
        Trace.WriteLine($"Balloon tip ({symbol}) {title}: {message}")
        Return
      End If
      _NotifyIcon.ShowBalloonTip(5000, title, message, CType(symbol, System.Windows.Forms.ToolTipIcon))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      If _NotifyIcon IsNot Nothing Then
        _NotifyIcon.Visible = False
        _NotifyIcon.Dispose()
        _NotifyIcon = Nothing
      End If
    End Sub

  End Class

End Namespace
