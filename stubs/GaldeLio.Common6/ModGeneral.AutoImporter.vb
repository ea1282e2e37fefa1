' Stand-in for GaldeLio.Common6's string helpers (ModGeneral): the members the AutoImporter calls.
Partial Public Module ModGeneral

  ''' <summary>
  ''' The value after key and separator in text, up to the terminator (or the end), e.g. "Main" from
  ''' "app.exe /Profile=Main /silent" for key "/Profile", separator "=" and terminator " ". Returns ""
  ''' when the key isn't there.
  ''' </summary>
  Public Function GetStringSection2(text As String, key As String, separator As String, caseSensitive As Boolean, terminator As String, trim As Boolean) As String
    Dim comparison = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
    Dim start = If(text, "").IndexOf(key & separator, comparison)
    If start < 0 Then Return ""
    start += (key & separator).Length
    Dim finish = text.IndexOf(terminator, start, comparison)
    Dim value = If(finish < 0, text.Substring(start), text.Substring(start, finish - start))
    Return If(trim, value.Trim(), value)
  End Function

End Module
