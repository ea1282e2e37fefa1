Imports System.Collections.ObjectModel
' Stand-in for GaldeLio.MyriadMediaEngineCore6: the log lines as a collection a view can show.
Partial Public Class AppLogViewModel
  Public ReadOnly Property Items As New ObservableCollection(Of AppLogItemStruct)

  Public Sub New(log As AppLog)
    SyncLock log.Items
      For Each item In log.Items
        Items.Add(item)
      Next
      AddHandler log.ItemAdded, Sub(s, item) Items.Add(item)
    End SyncLock
  End Sub
End Class
