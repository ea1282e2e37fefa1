' Stand-in for GaldeLio.MyriadDatabaseCore6's DbCoreShared.
Partial Public Class DbCoreShared
  ''' <summary>0 (Ok) when the directory is open; the stand-in directory defines no security areas to
  ''' refuse. 91 (login failed) when it isn't open.</summary>
  Public Shared Function CheckDirectoryAppSecurityAreas(db As Directory6.DirectoryDatabase, silentMode As Boolean) As Task(Of Integer)
    Return Task.FromResult(If(db IsNot Nothing AndAlso db.IsOpen, 0, 91))
  End Function

  ''' <summary>Explains the recipients a notification type takes (a message box: the help pages can't be had).</summary>
  Public Shared Sub NotificationSubscriberHelp(owner As Object)
    System.Windows.MessageBox.Show(TryCast(owner, System.Windows.Window), "Each notification type is sent to its recipients: e-mail addresses, or ""pushover:"" followed by a Pushover user ID, separated by commas.", "Notification subscribers", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
  End Sub
End Class
