' Stand-in for GaldeLio.MyriadDatabaseCore6.Tools.UI's button helpers (attached properties): Enter
' presses the default button and a cancel button closes its dialog.
Imports System.Windows.Controls

Namespace Global.GaldeLio.MyriadDatabaseCore6.Tools.UI
  Partial Public Class ButtonHelper

    Public Shared ReadOnly IsDefaultOnEnterProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsDefaultOnEnter", GetType(Boolean), GetType(ButtonHelper),
      New PropertyMetadata(False, Sub(d, e) If TypeOf d Is Button Then DirectCast(d, Button).IsDefault = CBool(e.NewValue)))
    Public Shared Function GetIsDefaultOnEnter(d As DependencyObject) As Boolean
      Return CBool(d.GetValue(IsDefaultOnEnterProperty))
    End Function
    Public Shared Sub SetIsDefaultOnEnter(d As DependencyObject, value As Boolean)
      d.SetValue(IsDefaultOnEnterProperty, value)
    End Sub

    Public Shared ReadOnly IsCancelProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsCancel", GetType(Boolean), GetType(ButtonHelper),
      New PropertyMetadata(False, Sub(d, e) If TypeOf d Is Button Then DirectCast(d, Button).IsCancel = CBool(e.NewValue)))
    Public Shared Function GetIsCancel(d As DependencyObject) As Boolean
      Return CBool(d.GetValue(IsCancelProperty))
    End Function
    Public Shared Sub SetIsCancel(d As DependencyObject, value As Boolean)
      d.SetValue(IsCancelProperty, value)
    End Sub

    ''' <summary>A cancel button with CloseOnClick closes its window (also when it isn't a dialog); other
    ''' buttons leave closing to their own handler.</summary>
    Public Shared ReadOnly CloseOnClickProperty As DependencyProperty = DependencyProperty.RegisterAttached("CloseOnClick", GetType(Boolean), GetType(ButtonHelper),
      New PropertyMetadata(False, AddressOf OnCloseOnClickChanged))
    Public Shared Function GetCloseOnClick(d As DependencyObject) As Boolean
      Return CBool(d.GetValue(CloseOnClickProperty))
    End Function
    Public Shared Sub SetCloseOnClick(d As DependencyObject, value As Boolean)
      d.SetValue(CloseOnClickProperty, value)
    End Sub

    Private Shared Sub OnCloseOnClickChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim b = TryCast(d, Button)
      If b Is Nothing Then Return
      RemoveHandler b.Click, AddressOf CloseOnClick
      If CBool(e.NewValue) Then AddHandler b.Click, AddressOf CloseOnClick
    End Sub

    Private Shared Sub CloseOnClick(sender As Object, e As RoutedEventArgs)
      Dim b = DirectCast(sender, Button)
      If Not b.IsCancel Then Return
      Window.GetWindow(b)?.Close()
    End Sub

  End Class
End Namespace
