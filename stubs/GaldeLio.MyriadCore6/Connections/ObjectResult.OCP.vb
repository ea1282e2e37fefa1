' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.

Namespace Connections

  Partial Public Class ObjectResult(Of T)
    Inherits ResultBase
    Public Property Result As T

    Public Sub New()
    End Sub

    Public Sub New(result As T)
      Me.Result = result
    End Sub
  End Class

End Namespace
