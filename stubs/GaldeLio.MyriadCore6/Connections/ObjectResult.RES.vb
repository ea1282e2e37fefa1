' Stand-in for GaldeLio.MyriadCore6's ObjectResult (the GaldeLio library can't be had): a call's result value.
Namespace Connections.Responses

  Partial Public Class ObjectResult(Of T)

    Public Property Result As T

  End Class

End Namespace
