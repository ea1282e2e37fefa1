' Stand-in for the media engine's log view model (GaldeLio.MyriadMediaEngineCore6.AppLogViewModel).
Namespace Global.GaldeLio.MyriadMediaEngineCore6

  Partial Public Class AppLogViewModel

    Public ReadOnly Property Log As AppLog

    Public Sub New(log As AppLog)
      Me.Log = log
    End Sub

  End Class

End Namespace
