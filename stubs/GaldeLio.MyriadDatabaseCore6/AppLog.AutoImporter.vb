' Stand-in for the media engine's application log (GaldeLio.MyriadMediaEngineCore6.AppLog). It sits in
' this assembly because the database stand-in's importer groups each carry one; it keeps the entries in
' memory and, once SetupLogging is called with LogToFile, appends them to a text file.
Imports System.IO
Imports GaldeLio.Common6

Namespace Global.GaldeLio.MyriadMediaEngineCore6

  Partial Public Class AppLog

    <Flags>
    Public Enum FileFlags
      None = 0
      LogToFile = 1
      DailyFiles = 2
    End Enum

    Private ReadOnly _Lock As New Object
    Private _Folder As String
    Private _FileName As String
    Private _Flags As FileFlags

    Public ReadOnly Property Items As New List(Of AppLogItemStruct)

    Public Sub SetupLogging(folder As String, fileName As String, flags As FileFlags, silent As Boolean)
      _Folder = folder
      _FileName = If(fileName, Path.GetFileNameWithoutExtension(If(Reflection.Assembly.GetEntryAssembly()?.Location, "Application")))
      _Flags = flags
    End Sub

    Public Sub Add(sourceType As AppLogItemStruct.SourceTypeEnum, source As String, message As String)
      Dim item As New AppLogItemStruct With {.DateTimeUtc = Date.UtcNow, .SourceType = sourceType, .Source = source, .Message = message}
      SyncLock _Lock
        Items.Add(item)
        If _Flags.HasFlag(FileFlags.LogToFile) AndAlso _Folder > "" Then
          Try
            Directory.CreateDirectory(_Folder)
            Dim name = If(_Flags.HasFlag(FileFlags.DailyFiles), $"{_FileName}_{Date.Now:yyyyMMdd}.log", $"{_FileName}.log")
            File.AppendAllText(Path.Combine(_Folder, name), $"{Date.Now:yyyy-MM-dd HH:mm:ss}{vbTab}{sourceType}{vbTab}{source}{vbTab}{message}{Environment.NewLine}")
          Catch ex As Exception
            ReportError($"writing the log in '{_Folder}'", ex, True)
          End Try
        End If
      End SyncLock
    End Sub

  End Class

End Namespace
