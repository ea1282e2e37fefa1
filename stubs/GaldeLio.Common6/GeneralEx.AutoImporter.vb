' Stand-in for GaldeLio.Common6's GeneralEx helpers: the members the AutoImporter calls.
Imports System.IO

Partial Public Class GeneralEx

  ''' <summary>True when the system disk has at least minimumBytes free.</summary>
  Public Shared Function CheckAvailableSystemDiskSpace(minimumBytes As Long, silent As Boolean) As Boolean
    Try
      Dim root = Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
      Dim free = New DriveInfo(If(root > "", root, Path.GetPathRoot(Path.GetTempPath()))).AvailableFreeSpace
      If free >= minimumBytes Then Return True
      ReportError($"checking the system disk space ({free:N0} bytes free, {minimumBytes:N0} needed)", New IOException("Not enough free disk space."), silent)
      Return False
    Catch ex As Exception
      ReportError("checking the system disk space", ex, silent)
      Return False
    End Try
  End Function

End Class
