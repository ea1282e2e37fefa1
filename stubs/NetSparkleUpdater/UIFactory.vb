' Stand-in for NetSparkleUpdater.UI.WPF (not served here): the update windows' factory and icon helper.
Imports System.Windows
Imports System.Windows.Media

Namespace UI.WPF
  Partial Public Class UIFactory
    Public Sub New(applicationIcon As ImageSource)
      Me.ApplicationIcon = applicationIcon
    End Sub
    Public ReadOnly Property ApplicationIcon As ImageSource
    Public Property ProcessWindowAfterInit As Action(Of Window, UIFactory)
  End Class
End Namespace
