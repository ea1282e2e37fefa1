' Stand-in for GaldeLio.Common6's registry helper, over Microsoft.Win32.Registry.
Partial Public Class CalriDex
  Public Enum HiveConstants
    HKEY_CURRENT_USER
    HKEY_LOCAL_MACHINE
  End Enum

  Public Shared Function ReadString(hive As HiveConstants, key As String, valueName As String, defaultValue As String) As String
    Dim root = If(hive = HiveConstants.HKEY_LOCAL_MACHINE, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
    Using subKey = root.OpenSubKey(key)
      Return If(subKey?.GetValue(valueName, defaultValue)?.ToString, defaultValue)
    End Using
  End Function
End Class
