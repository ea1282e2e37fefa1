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
      All = LogToFile Or DailyFiles
    End Enum

    Private _Folder As String
    Private _FileName As String
    Private _Flags As FileFlags

    Public ReadOnly Property Items As New List(Of AppLogItemStruct)
    Public Event ItemAdded(sender As Object, item As AppLogItemStruct)

    Public Sub SetupLogging(folder As String, flags As FileFlags)
      SetupLogging(folder, Nothing, flags, True)
    End Sub

    Public Sub SetupLogging(folder As String, fileName As String, flags As FileFlags, silent As Boolean)
      _Folder = folder
      _FileName = If(fileName, Path.GetFileNameWithoutExtension(If(Reflection.Assembly.GetEntryAssembly()?.Location, "Application")))
      _Flags = flags
    End Sub

    Public Sub Add(sourceType As AppLogItemStruct.SourceTypeEnum, source As String, message As String)
      Add(New AppLogItemStruct(sourceType, source, message))
    End Sub

    Public Sub Add(item As AppLogItemStruct)
      SyncLock Items
        Items.Add(item)
        If _Flags.HasFlag(FileFlags.LogToFile) AndAlso _Folder > "" Then
          Try
            Directory.CreateDirectory(_Folder)
            Dim name = If(_Flags.HasFlag(FileFlags.DailyFiles), $"{_FileName}_{Date.Now:yyyyMMdd}.log", $"{_FileName}.log")
            File.AppendAllText(Path.Combine(_Folder, name), $"{Date.Now:yyyy-MM-dd HH:mm:ss}{vbTab}{item.SourceType}{vbTab}{item.Source}{vbTab}{item.Message}{Environment.NewLine}")
          Catch ex As Exception
            ReportError($"writing the log in '{_Folder}'", ex, True)
          End Try
        End If
      End SyncLock
      RaiseEvent ItemAdded(Me, item)
    End Sub

  End Class

End Namespace
