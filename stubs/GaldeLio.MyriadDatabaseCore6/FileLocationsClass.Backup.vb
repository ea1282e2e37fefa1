' Stand-in for GaldeLio.MyriadDatabaseCore6's file locations of a profile.
Partial Public Class FileLocationsClass
  Public Enum LogPathTypeEnum
    GeneralLogging
  End Enum

  Public Property SqlConnectionSettings As Common6.SqlConnectionSettings
  ''' <summary>The folder the logs go under.</summary>
  Public Property LoggingBasePath As String = IO.Path.Combine(IO.Path.GetTempPath(), "GaldeLioLogs")

  Public Function GetLogPath(pathType As LogPathTypeEnum) As String
    Return IO.Path.Combine(LoggingBasePath, pathType.ToString)
  End Function
End Class
