Imports System.ComponentModel
' Stand-in for GaldeLio.MyriadSyncCore6: the saved settings of one backup destination.
Public Class FileSystemSettings
  Implements INotifyPropertyChanged
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Sub NotifyPropertyChanged(name As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
  End Sub

  Private _IsAuthenticated As Boolean
  Public Property IsAuthenticated As Boolean
    Get
      Return _IsAuthenticated
    End Get
    Set(value As Boolean)
      _IsAuthenticated = value
      NotifyPropertyChanged(NameOf(IsAuthenticated))
    End Set
  End Property
  Public Property IsEnabled As Boolean = True
  Public Property OperationAttemptCount As Integer = 1
  Public Property MyriadProfileName As String
  ''' <summary>Where the destination is, for the log.</summary>
  Public Overridable ReadOnly Property InfoText As String
    Get
      Return ""
    End Get
  End Property
End Class

Public Class DiskFileSystemSettings
  Inherits FileSystemSettings
  Private _Path As String
  ''' <summary>Notifies, so a folder chosen with Browse shows in the destination window.</summary>
  Public Property Path As String
    Get
      Return _Path
    End Get
    Set(value As String)
      _Path = value
      NotifyPropertyChanged(NameOf(Path))
    End Set
  End Property
  Public Overrides ReadOnly Property InfoText As String
    Get
      Return Path
    End Get
  End Property
End Class

Public Class FTPFileSystemSettings
  Inherits FileSystemSettings
  Public Enum FtpProtocolEnum
    <Description("ftp://")> FTP
    <Description("ftps://")> FTPS
  End Enum
  Public Property Host As String
  Public Property Port As Integer
  Public Property UserName As String
  Public Property Password As String
  Public Property FtpProtocol As FtpProtocolEnum
  Public Overrides ReadOnly Property InfoText As String
    Get
      Return Host
    End Get
  End Property
End Class

Public Class DropboxBackupAppFileSystemSettings
  Inherits FileSystemSettings
  Public Property AppName As String
  Public Property AppKey As String
  Public Property AppSecret As String
End Class

Public Class OneDriveAppFileSystemSettings
  Inherits FileSystemSettings
  Public Property AppID As String
End Class
