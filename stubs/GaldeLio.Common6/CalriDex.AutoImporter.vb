' Stand-in for GaldeLio.Common6's registry helper (CalriDex): the members the AutoImporter calls.
Imports Microsoft.Win32

Partial Public Class CalriDex

  Public Enum HiveConstants
    HKEY_CURRENT_USER
  End Enum

  ''' <summary>The DWORD value, or defaultValue when the key or value is missing or unreadable.</summary>
  Public Shared Function ReadDWord(hive As HiveConstants, keyName As String, valueName As String, defaultValue As Integer) As Integer
    Try
      Using key = Registry.CurrentUser.OpenSubKey(keyName)
        Dim value = key?.GetValue(valueName)
        Return If(TypeOf value Is Integer, CInt(value), defaultValue)
      End Using
    Catch ex As Exception
      Return defaultValue
    End Try
  End Function

End Class
