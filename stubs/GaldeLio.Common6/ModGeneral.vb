' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection

Partial Public Class ModGeneral

  ''' <summary>The value of "key&lt;separator&gt;value" in text, up to the terminator; "" when the key is missing.</summary>
  Public Shared Function GetStringSection2(text As String, key As String, separator As String, caseSensitive As Boolean, terminator As String, removeQuotes As Boolean) As String
    Dim start = If(text, "").IndexOf(key & separator, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
    If start < 0 Then Return ""
    start += key.Length + separator.Length
    Dim finish = text.IndexOf(terminator, start, StringComparison.Ordinal)
    Dim value = If(finish < 0, text.Substring(start), text.Substring(start, finish - start))
    Return If(removeQuotes, value.Trim(""""c), value)
  End Function

  ''' <summary>Appends "key&lt;separator&gt;value" to text, joined by the terminator.</summary>
  Public Shared Function AddStringSection2(text As String, key As String, value As String, separator As String, caseSensitive As Boolean, terminator As String) As String
    Dim section = key & separator & value
    Return If(String.IsNullOrEmpty(text), section, text & terminator & section)
  End Function

End Class
