' Stand-in for GaldeLio.Common6.UI's splash screen: a plain window showing the product and the
' current start-up action (no fade).
Imports System.Windows
Imports GaldeLio.Common6
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class SplashScreen

  Public Class SplashInfoClass
    Public Property ProductColorHigh As Color
    Public Property ProductColorLow As Color
    Public Property ProduceHeadline As String
    Public Property ProductSubTitle As String
    Public Property ProductName As String
    Public Property UnderlayLogoImage As BitmapImage

    Public Shared Function GetFromVbAssembly(info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo) As SplashInfoClass
      Return New SplashInfoClass With {.ProductName = info.ProductName, .ProduceHeadline = info.Title, .ProductSubTitle = info.Description}
    End Function
  End Class

  Public Class SplashWindow
    Inherits Window

    Public Sub WaitForFadeInToComplete()
    End Sub
  End Class

  Private ReadOnly _Info As SplashInfoClass
  Private ReadOnly _Action As New TextBlock With {.Margin = New Thickness(16)}

  Public ReadOnly Property Dialog As SplashWindow

  Public Sub New(info As SplashInfoClass)
    _Info = info
  End Sub

  Public Property TopMost As Boolean
    Get
      Return Dialog IsNot Nothing AndAlso Dialog.Topmost
    End Get
    Set(value As Boolean)
      If Dialog IsNot Nothing Then Dialog.Topmost = value
    End Set
  End Property

  Public Sub ShowModernMyriadSplash()
    Dim panel As New StackPanel
    panel.Children.Add(New TextBlock With {.Text = _Info.ProduceHeadline, .FontSize = 28, .Margin = New Thickness(16, 16, 16, 0), .Foreground = New SolidColorBrush(_Info.ProductColorHigh)})
    panel.Children.Add(New TextBlock With {.Text = _Info.ProductSubTitle, .FontSize = 18, .Margin = New Thickness(16, 0, 16, 0), .Foreground = New SolidColorBrush(_Info.ProductColorLow)})
    panel.Children.Add(_Action)
    _Dialog = New SplashWindow With {.Title = _Info.ProductName, .Content = panel, .Width = 420, .Height = 200, .WindowStyle = WindowStyle.None,
      .WindowStartupLocation = WindowStartupLocation.CenterScreen, .ShowInTaskbar = False}
    _Dialog.Show()
  End Sub

  Public Sub SetCurrentAction(action As String)
    _Action.Text = action
  End Sub

  Public Sub LoadComplete()
    Close()
  End Sub

  Public Sub Close()
    _Dialog?.Close()
  End Sub

End Class
