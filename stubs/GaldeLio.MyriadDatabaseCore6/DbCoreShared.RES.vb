' Stand-in for GaldeLio.MyriadDatabaseCore6's DbCoreShared.
Partial Public Class DbCoreShared
  ''' <summary>0 (Ok) when the directory is open; the stand-in directory defines no security areas to
  ''' refuse. 91 (login failed) when it isn't open.</summary>
  Public Shared Function CheckDirectoryAppSecurityAreas(db As Directory6.DirectoryDatabase, silentMode As Boolean) As Task(Of Integer)
    Return Task.FromResult(If(db IsNot Nothing AndAlso db.IsOpen, 0, 91))
  End Function
End Class
