Imports System.Runtime.CompilerServices
' Stand-in for GaldeLio.Common6's general helpers the Playout Backup calls.
Partial Public Module ModGeneral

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
