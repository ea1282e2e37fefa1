' Stand-in for GaldeLio.Common6's GeneralEx helpers (the GaldeLio library can't be had): file delete and disk space check.
Imports System.Globalization
Imports System.Reflection

Partial Public Class GeneralEx

  Public Shared Sub DFSDelete(fileName As String)
    IO.File.Delete(fileName)
  End Sub

  ''' <summary>True when the system drive has at least the given free bytes; a shortage is logged.</summary>
  Public Shared Function CheckAvailableSystemDiskSpace(bytes As Long, silentMode As Boolean) As Boolean
    Dim drive As New IO.DriveInfo(IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System)))
    If drive.AvailableFreeSpace >= bytes Then Return True
    Append($"Not enough disk space on {drive.Name}: {drive.AvailableFreeSpace} bytes free, {bytes} needed", DebugMode.Error, DebugIndent.None)
    Return False
  End Function

End Class
