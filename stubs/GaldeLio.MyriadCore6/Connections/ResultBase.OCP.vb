' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.

Namespace Connections

  Partial Public Class ResultBase
    Public Property FailMessage As String = ""
    Public Property Exception As Exception

    ''' <summary>The failure message, else the exception's message, else "".</summary>
    Public ReadOnly Property FailOrExceptionMessage As String
      Get
        Return If(FailMessage > "", FailMessage, If(Exception?.Message, ""))
      End Get
    End Property
  End Class

End Namespace
