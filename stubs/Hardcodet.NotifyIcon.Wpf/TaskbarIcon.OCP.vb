' Stand-in for Hardcodet.NotifyIcon.Wpf (not served): the tray icon, through the Windows Forms
' NotifyIcon. It shows the program's icon with the tooltip text, opens the element's context menu
' on a right click, runs DoubleClickCommand on a double click (when set) and shows balloon tips.
Imports System.Windows
Imports System.Windows.Input

<Assembly: System.Windows.Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Private _NotifyIcon As System.Windows.Forms.NotifyIcon

    Public Sub New()
      AddHandler Loaded, Sub() ShowIcon()
    End Sub

    Private _ToolTipText As String = ""
    Public Property ToolTipText As String
      Get
        Return _ToolTipText
      End Get
      Set(value As String)
        _ToolTipText = If(value, "")
        If _NotifyIcon IsNot Nothing Then _NotifyIcon.Text = Left(_ToolTipText, 63)
      End Set
    End Property

    Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(DoubleClickCommand), GetType(ICommand), GetType(TaskbarIcon))

    Public Property DoubleClickCommand As ICommand
      Get
        Return CType(GetValue(DoubleClickCommandProperty), ICommand)
      End Get
      Set(value As ICommand)
        SetValue(DoubleClickCommandProperty, value)
      End Set
    End Property

    Private Sub ShowIcon()
      If _NotifyIcon IsNot Nothing Then Return
      Dim exe = Reflection.Assembly.GetEntryAssembly()?.Location
      _NotifyIcon = New System.Windows.Forms.NotifyIcon With {
        .Icon = If(exe Is Nothing, System.Drawing.SystemIcons.Application, If(System.Drawing.Icon.ExtractAssociatedIcon(exe), System.Drawing.SystemIcons.Application)),
        .Text = Left(_ToolTipText, 63), .Visible = True}
      AddHandler _NotifyIcon.MouseUp, Sub(s, e)
                                        If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso ContextMenu IsNot Nothing Then
                                          ContextMenu.DataContext = DataContext
                                          ContextMenu.IsOpen = True
                                        End If
                                      End Sub
      AddHandler _NotifyIcon.DoubleClick, Sub()
                                            If DoubleClickCommand?.CanExecute(Nothing) Then DoubleClickCommand.Execute(Nothing)
                                          End Sub
    End Sub

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      Dim tipIcon = If(symbol = BalloonIcon.Info, System.Windows.Forms.ToolTipIcon.Info, If(symbol = BalloonIcon.Warning, System.Windows.Forms.ToolTipIcon.Warning,
                       If(symbol = BalloonIcon.Error, System.Windows.Forms.ToolTipIcon.Error, System.Windows.Forms.ToolTipIcon.None)))
      _NotifyIcon?.ShowBalloonTip(5000, title, message, tipIcon)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      If _NotifyIcon Is Nothing Then Return
      _NotifyIcon.Visible = False
      _NotifyIcon.Dispose()
      _NotifyIcon = Nothing
    End Sub

  End Class

End Namespace
