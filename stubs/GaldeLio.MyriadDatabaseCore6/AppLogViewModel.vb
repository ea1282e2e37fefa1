' Stand-in for the media engine's log view model (GaldeLio.MyriadMediaEngineCore6.AppLogViewModel): the
' log lines as a collection a view can show.
Namespace Global.GaldeLio.MyriadMediaEngineCore6

  Partial Public Class AppLogViewModel

    Public ReadOnly Property Log As AppLog
    Public ReadOnly Property Items As New Collections.ObjectModel.ObservableCollection(Of AppLogItemStruct)

    ''' <summary>Lines logged on other threads are added on the thread that made the view model (the UI).</summary>
    Public Sub New(log As AppLog)
      Me.Log = log
      Dim context = Threading.SynchronizationContext.Current
      SyncLock log.Items
        For Each item In log.Items
          Items.Add(item)
        Next
        AddHandler log.ItemAdded, Sub(s, item)
                                    If context Is Nothing Then
                                      Items.Add(item)
                                    Else
                                      context.Post(Sub(x) Items.Add(item), Nothing)
                                    End If
                                  End Sub
      End SyncLock
    End Sub

  End Class

End Namespace
