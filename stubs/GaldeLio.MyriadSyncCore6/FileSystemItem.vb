' Stand-in for GaldeLio.MyriadSyncCore6: a file or folder on a file system (Path is the folder, "\"-separated).
Public Class FileSystemItem
  Public Property Name As String
  Public Property Path As String
  Public Property EntityStream As IO.Stream
  Public Property LastWriteTimeUtc As Date
  Public Property IsFile As Boolean

  Public Sub New()
  End Sub

  Public Sub New(name As String)
    Me.Name = name
  End Sub
End Class
