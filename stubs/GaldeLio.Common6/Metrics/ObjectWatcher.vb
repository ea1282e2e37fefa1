' Stand-in for GaldeLio.Common6's metrics (telemetry service): events go to the debug log only.
Partial Public Class Metrics

  Partial Public Class ObjectWatcher

    Public Sub New(owner As Object, trackLoaded As Boolean, trackUnloaded As Boolean)
    End Sub

    Public Sub TrackEvent(name As String, properties As Dictionary(Of String, String), metrics As Dictionary(Of String, Double))
      Append($"Metrics event {name} {String.Join(",", If(properties, New Dictionary(Of String, String)))}", DebugMode.Verbose, DebugIndent.None)
    End Sub

  End Class

  ''' <summary>Turns {"key1","value1","key2","value2",...} into a dictionary.</summary>
  Public Shared Function GetPropertiesFromPairsArray(pairs As String()) As Dictionary(Of String, String)
    Dim result As New Dictionary(Of String, String)
    For i = 0 To pairs.Length - 2 Step 2
      result(pairs(i)) = pairs(i + 1)
    Next
    Return result
  End Function

End Class
