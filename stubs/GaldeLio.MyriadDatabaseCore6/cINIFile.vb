' Stand-in for GaldeLio.MyriadDatabaseCore6's cINIFile (Myriad database library): reads values of
' an .ini file ([section] and key=value lines; keys and sections are not case-sensitive).
Partial Public Class cINIFile

  Private ReadOnly _Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

  Public Sub New(filename As String)
    Dim section = ""
    For Each raw In IO.File.ReadAllLines(filename)
      Dim line = raw.Trim
      If line.StartsWith("[") AndAlso line.EndsWith("]") Then
        section = line.Substring(1, line.Length - 2).Trim
      ElseIf line.Contains("=") AndAlso Not line.StartsWith(";") Then
        Dim i = line.IndexOf("="c)
        _Values(section & "|" & line.Substring(0, i).Trim) = line.Substring(i + 1).Trim
      End If
    Next
  End Sub

  Public Function ReadString(section As String, key As String, defaultValue As String) As String
    Dim value As String = Nothing
    Return If(_Values.TryGetValue(section & "|" & key, value), value, defaultValue)
  End Function

  Public Function ReadInteger(section As String, key As String, defaultValue As Integer) As Integer
    Dim result As Integer
    Return If(Integer.TryParse(ReadString(section, key, ""), result), result, defaultValue)
  End Function

End Class
