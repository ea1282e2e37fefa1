' Stand-in for GaldeLio.MyriadSyncCore6: the sync engine's exception and the SQL backup file names.
Public Class CloudStateException
  Inherits Exception
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class

Public Class DBBackupFile
  ''' <summary>The backup's name: the file name without its ".bak".</summary>
  Public Shared Function BackupNameFromPath(path As String) As String
    Return IO.Path.GetFileNameWithoutExtension(path)
  End Function
End Class
