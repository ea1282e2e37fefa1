' Stand-in for GaldeLio.Common6's CalriDex (GaldeLio library's registry access): reads the Windows
' registry through Microsoft.Win32.
Imports Microsoft.Win32

Partial Public Class CalriDex

  Public Enum HiveConstants
    HKEY_CURRENT_USER
    HKEY_LOCAL_MACHINE
  End Enum

  Private Shared Function OpenKey(hive As HiveConstants, path As String) As RegistryKey
    Dim root = If(hive = HiveConstants.HKEY_LOCAL_MACHINE, Registry.LocalMachine, Registry.CurrentUser)
    Return root.OpenSubKey(path, False)
  End Function

  Public Shared Function KeyExists(hive As HiveConstants, path As String) As Boolean
    Try
      Using key = OpenKey(hive, path)
        Return key IsNot Nothing
      End Using
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>The DWORD value, or the default when the key or value is missing.</summary>
  Public Shared Function ReadDWord(hive As HiveConstants, path As String, valueName As String, defaultValue As Integer) As Integer
    Try
      Using key = OpenKey(hive, path)
        Dim value = key?.GetValue(valueName)
        Return If(TypeOf value Is Integer, CInt(value), defaultValue)
      End Using
    Catch ex As Exception
      Return defaultValue
    End Try
  End Function

End Class
