' Stand-in for GaldeLio.Common6's IntegerResult: the members the AutoImporter calls.
Partial Public Class IntegerResult
  Inherits Result(Of Integer)

  Public Sub New()
  End Sub

  Public Sub New(value As Integer)
    MyBase.New(value)
  End Sub

  Public Sub New(failMessage As String, ex As Exception)
    MyBase.New(failMessage, ex)
  End Sub

  ''' <summary>Carries another result's failure on.</summary>
  Public Sub New(other As ResultBase)
    FailMessage = If(other?.FailOrExceptionMessage(), "No result")
  End Sub

End Class
