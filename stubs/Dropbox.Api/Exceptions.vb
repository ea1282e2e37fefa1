' Stand-in for the Dropbox SDK (not served here): the exception types the Playout Backup names.
' Nothing here talks to Dropbox, so none of them is ever thrown by this build.
Public Class DropboxException
  Inherits Exception
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class RateLimitException
  Inherits DropboxException
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class AuthException
  Inherits DropboxException
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class ApiException(Of TError)
  Inherits DropboxException
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class

Namespace Files
  Public Class DeleteError
    Public Class TooManyWriteOperations
      Inherits DeleteError
    End Class
  End Class
End Namespace
