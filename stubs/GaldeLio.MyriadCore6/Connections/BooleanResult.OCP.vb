' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.

Namespace Connections

  Partial Public Class BooleanResult
    Inherits ObjectResult(Of Boolean)
  End Class

End Namespace
