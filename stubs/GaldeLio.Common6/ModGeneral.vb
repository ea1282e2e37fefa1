Imports System.Runtime.CompilerServices
' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the programs call.
Imports System.Globalization
Imports System.Reflection

Partial Public Module ModGeneral

  ''' <summary>The value of "key&lt;separator&gt;value" in text, up to the terminator (a quoted value up to its closing quote); "" when the key is missing.</summary>
  Public Function GetStringSection2(text As String, key As String, separator As String, caseSensitive As Boolean, terminator As String, removeQuotes As Boolean) As String
    Dim start = If(text, "").IndexOf(key & separator, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
    If start < 0 Then Return ""
    start += key.Length + separator.Length
    Dim quoted = start < text.Length AndAlso text(start) = """"c
    Dim finish = If(quoted, text.IndexOf(""""c, start + 1), text.IndexOf(terminator, start, StringComparison.Ordinal))
    If quoted AndAlso finish >= 0 Then finish += 1
    Dim value = If(finish < 0, text.Substring(start), text.Substring(start, finish - start))
    Return If(removeQuotes, value.Trim(""""c), value)
  End Function

  ''' <summary>Appends "key&lt;separator&gt;value" to text, joined by the terminator.</summary>
  Public Function AddStringSection2(text As String, key As String, value As String, separator As String, caseSensitive As Boolean, terminator As String) As String
    Dim section = key & separator & value
    Return If(String.IsNullOrEmpty(text), section, text & terminator & section)
  End Function

  <Extension>
  Public Function ToInvariantString(value As Integer) As String
    Return value.ToString(Globalization.CultureInfo.InvariantCulture)
  End Function

  Public Function IsInRange(value As Integer, min As Integer, max As Integer) As Boolean
    Return value >= min AndAlso value <= max
  End Function

  Public Function ToRange(value As Double, min As Double, max As Double) As Double
    Return Math.Max(min, Math.Min(max, value))
  End Function

  ''' <summary>The time rounded up to the next whole second (a whole second stays).</summary>
  Public Function RoundUpToSecond(value As Date) As Date
    Dim rest = value.Ticks Mod TimeSpan.TicksPerSecond
    Return If(rest = 0, value, value.AddTicks(TimeSpan.TicksPerSecond - rest))
  End Function

End Module
