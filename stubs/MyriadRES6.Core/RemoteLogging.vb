' Stand-in for GaldeLio.MyriadRemote6.Core's RemoteLogging: the server's log lines (shown in the main
' window), also written to the debug log.
Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports GaldeLio.MyriadMediaEngineCore6

Public Class RemoteLogging

  Public Enum LoggingLevelEnum
    Normal = 0
    Verbose = 1
  End Enum

  Private ReadOnly _Dispatcher As Dispatcher

  Public Sub New(dispatcher As Dispatcher)
    _Dispatcher = dispatcher
  End Sub

  Public ReadOnly Property Items As New ObservableCollection(Of AppLogItemStruct)

  Public Sub Add(sourceType As AppLogItemStruct.SourceTypeEnum, text As String)
    Add(sourceType, sourceType.ToString(), text)
  End Sub

  Public Sub Add(sourceType As AppLogItemStruct.SourceTypeEnum, source As String, text As String)
    Dim item As New AppLogItemStruct With {.DateTimeUtc = Date.UtcNow, .SourceType = sourceType, .Source = source, .Message = text}
    Append($"{source}: {text}", DebugMode.Normal, DebugIndent.None)
    If _Dispatcher Is Nothing OrElse _Dispatcher.CheckAccess() Then
      Items.Add(item)
    ElseIf Not _Dispatcher.HasShutdownStarted Then
      _Dispatcher.BeginInvoke(Sub() Items.Add(item))
    End If
  End Sub

End Class
