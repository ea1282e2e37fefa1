' Stand-in for GaldeLio.MyriadMediaEngineCore6's application log: keeps the lines in Items and,
' once SetupLogging has named a folder, appends them to a daily file there.
Partial Public Class AppLog
  <Flags> Public Enum FileFlags
    None = 0
    All = 1
  End Enum

  Private _logFolder As String
  Public ReadOnly Property Items As New List(Of AppLogItemStruct)
  Public Event ItemAdded(sender As Object, item As AppLogItemStruct)

  Public Sub SetupLogging(folder As String, flags As FileFlags)
    If flags = FileFlags.None Then Return
    IO.Directory.CreateDirectory(folder)
    _logFolder = folder
  End Sub

  Public Sub Add(item As AppLogItemStruct)
    SyncLock Items
      Items.Add(item)
      If _logFolder IsNot Nothing Then IO.File.AppendAllText(IO.Path.Combine(_logFolder, $"{Date.Now:yyyyMMdd}.log"), item.ToString & vbLf)
    End SyncLock
    RaiseEvent ItemAdded(Me, item)
  End Sub

  Public Sub Add(sourceType As AppLogItemStruct.SourceTypeEnum, sourceName As String, message As String)
    Add(New AppLogItemStruct(sourceType, sourceName, message))
  End Sub
End Class
