' Stand-in for GaldeLio.Common6's progress: the percentage of the current action.
Partial Public Class ProgressClass
  Public Sub New()
  End Sub

  Public Property CurrentActionProgress As Double
End Class
