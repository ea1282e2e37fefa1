' Stand-in for GaldeLio.Common6.UI's splash screen: a plain window with the product's name, its
' colours and the current start-up step.
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class SplashScreen

  Partial Public Class SplashInfoClass
    Public Property ProductColorHigh As Color = Colors.Gray
    Public Property ProductColorLow As Color = Colors.Black
    Public Property ProduceHeadline As String
    Public Property ProductSubTitle As String
    Public Property ProductName As String
    Public Property UnderlayLogoImage As ImageSource
    Public Property Version As String

    Public Shared Function GetFromVbAssembly(info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo) As SplashInfoClass
      Return New SplashInfoClass With {.ProductName = info.ProductName, .ProduceHeadline = info.Title, .Version = info.Version.ToString()}
    End Function
  End Class

  Partial Public Class SplashDialog
    Inherits Window
    Friend ReadOnly ActionText As New TextBlock With {.Margin = New Thickness(0, 24, 0, 0)}
    ''' <summary>The plain splash has no fade-in; it is shown once rendered.</summary>
    Public Sub WaitForFadeInToComplete()
      Dispatcher.Invoke(Sub() Return, Threading.DispatcherPriority.Render)
    End Sub
  End Class

  Private ReadOnly _Info As SplashInfoClass

  Public Sub New(info As SplashInfoClass)
    _Info = info
  End Sub

  Public ReadOnly Property Dialog As SplashDialog

  Public Sub ShowModernMyriadSplash()
    Dim panel As New StackPanel With {.Margin = New Thickness(24)}
    panel.Children.Add(New TextBlock With {.Text = _Info.ProduceHeadline, .FontSize = 28, .Foreground = Brushes.White})
    panel.Children.Add(New TextBlock With {.Text = _Info.ProductSubTitle, .FontSize = 18, .Foreground = Brushes.White})
    panel.Children.Add(New TextBlock With {.Text = _Info.Version, .Foreground = Brushes.White})
    _Dialog = New SplashDialog With {.Content = panel, .Width = 480, .Height = 260, .WindowStyle = WindowStyle.None, .ResizeMode = ResizeMode.NoResize,
                                     .WindowStartupLocation = WindowStartupLocation.CenterScreen, .ShowInTaskbar = False, .Title = _Info.ProductName,
                                     .Background = New LinearGradientBrush(_Info.ProductColorHigh, _Info.ProductColorLow, 90)}
    _Dialog.ActionText.Foreground = Brushes.White
    panel.Children.Add(_Dialog.ActionText)
    _Dialog.Show()
  End Sub

  Public Property TopMost As Boolean
    Get
      Return _Dialog IsNot Nothing AndAlso _Dialog.Topmost
    End Get
    Set(value As Boolean)
      If _Dialog IsNot Nothing Then _Dialog.Topmost = value
    End Set
  End Property

  Public Sub SetCurrentAction(text As String)
    If _Dialog IsNot Nothing Then _Dialog.ActionText.Text = text
  End Sub

  Public Sub LoadComplete()
    Close()
  End Sub

  Public Sub Close()
    _Dialog?.Close()
  End Sub

End Class
