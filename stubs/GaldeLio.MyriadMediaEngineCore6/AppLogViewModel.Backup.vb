Imports System.Collections.ObjectModel
' Stand-in for GaldeLio.MyriadMediaEngineCore6: the log lines as a collection a view can show.
' Lines logged on other threads are added on the thread that made the view model (the UI).
Partial Public Class AppLogViewModel
  Public ReadOnly Property Items As New ObservableCollection(Of AppLogItemStruct)

  Public Sub New(log As AppLog)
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
