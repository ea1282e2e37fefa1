' Stand-in for GaldeLio.Common6's CalriDex registry reader (the GaldeLio library can't be had): reads values the programs ask for.
Imports System.Globalization
Imports System.Reflection

''' <summary>Registry reads.</summary>
Partial Public Class CalriDex

  Public Enum HiveConstants
    HKEY_CURRENT_USER
    HKEY_LOCAL_MACHINE
  End Enum

  Private Shared Function ReadValue(hive As HiveConstants, key As String, name As String) As Object
    Try
      Dim root = If(hive = HiveConstants.HKEY_LOCAL_MACHINE, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
      Using k = root.OpenSubKey(key)
        Return k?.GetValue(name)
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function KeyExists(hive As HiveConstants, key As String) As Boolean
    Try
      Dim root = If(hive = HiveConstants.HKEY_LOCAL_MACHINE, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
      Using k = root.OpenSubKey(key)
        Return k IsNot Nothing
      End Using
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function ReadString(hive As HiveConstants, key As String, name As String, defaultValue As String) As String
    Dim v = ReadValue(hive, key, name)
    Return If(v Is Nothing, defaultValue, v.ToString())
  End Function

  Public Shared Function ReadDWord(hive As HiveConstants, key As String, name As String, defaultValue As Integer) As Integer
    Dim v = ReadValue(hive, key, name)
    Return If(TypeOf v Is Integer, CInt(v), defaultValue)
  End Function

End Class
