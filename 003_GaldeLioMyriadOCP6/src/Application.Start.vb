Partial Public Class Application

    ''' <summary>Opens the main window (minimised when started with /silent).</summary>
    Private Sub ShowMainWindow()
        Dim window As New MainWindow
        MainWindow = window
        If CmdLineSilent Then window.WindowState = WindowState.Minimized
        window.Show()
    End Sub

End Class
