' Stand-in for GaldeLio.MyriadCore6's connection response types (Myriad playout core): a result
' value with a failure message or exception.

Namespace Connections

  Partial Public Module ResponseFunctions
    ''' <summary>True for a result without failure (and, for a Boolean result, True).</summary>
    Public Function IsSuccess(result As ResultBase) As Boolean
      If result Is Nothing OrElse result.FailOrExceptionMessage > "" Then Return False
      Return Not (TypeOf result Is BooleanResult) OrElse CType(result, BooleanResult).Result
    End Function
  End Module

End Namespace
