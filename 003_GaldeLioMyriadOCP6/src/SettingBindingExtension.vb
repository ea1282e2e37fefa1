' Binding preset to use the application settings as its source in two-way mode, so edits write
' back.
Imports System.Windows.Data

Public Class SettingBindingExtension
    Inherits Binding

    Public Sub New()
        Initialize()
    End Sub

    Public Sub New(ByVal path As String)
        MyBase.New(path)
        Initialize()
    End Sub

    Private Sub Initialize()
        Me.Source = My.Settings
        Me.Mode = BindingMode.TwoWay
    End Sub

End Class
