Partial Public Class Application

    ''' <summary>Until the main window is in the build, the application has no window to show.</summary>
    Private Sub ShowMainWindow()
    End Sub

End Class
