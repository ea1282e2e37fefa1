Imports System.IO
Imports GaldeLio.MyriadDatabaseCore6.OCP

Namespace OCP

    ''' <summary>
    ''' A station's update log: with logging on, each line goes to OCP_&lt;station id&gt;_&lt;date&gt;.log in
    ''' the logging folder; with purging on, older logs than the purge age (days) are deleted when it starts.
    ''' </summary>
    Public Class OcpStationLog

        ''' <summary>
        ''' The station is kept rather than its settings, so each Write reads the station's current
        ''' settings and follows changes to logging on, the folder or the path.
        ''' </summary>
        Private ReadOnly _Station As OCPStation
        Private ReadOnly _StationId As Integer
        ''' <summary>
        ''' Per instance, so only Write calls on this log wait for one another while appending.
        ''' </summary>
        Private ReadOnly _Lock As New Object

        Public Sub New(station As OCPStation)
            _Station = station
            _StationId = station.StationId
            Dim settings = station.Settings
            ' Purging happens only here, once per log object; a missing folder or logging being
            ' off skips it.
            If settings.LoggingEnabled AndAlso settings.PurgeLogs AndAlso Directory.Exists(settings.LoggingPath) Then
                ' The underscore after the id keeps stations apart: station 12's pattern
                ' OCP_12_*.log does not match OCP_120_yyyyMMdd.log.
                For Each file In Directory.GetFiles(settings.LoggingPath, $"OCP_{_StationId}_*.log")
                    ' Age is taken from the last write time: with PurgeLogsAge 30, a log last
                    ' written 31 days ago is deleted and one written 29 days ago stays.
                    If IO.File.GetLastWriteTime(file) < Date.Now.AddDays(-settings.PurgeLogsAge) Then
                        Try
                            ' A file that can't be deleted, for example one still open, is skipped
                            ' so the rest are still purged and construction still completes.
                            IO.File.Delete(file)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        End Sub

        Public Sub Write(line As String)
            Dim _Settings = _Station.Settings
            ' The debug line is written even when file logging is off.
            DebugCode.Append($"Station {_StationId}: {line}", Common6.DebugMode.Verbose, Common6.DebugIndent.None)
            If Not _Settings.LoggingEnabled OrElse String.IsNullOrWhiteSpace(_Settings.LoggingPath) Then Return
            Try
                SyncLock _Lock
                    Directory.CreateDirectory(_Settings.LoggingPath)
                    ' The local date is taken at each write, so lines after midnight go to a new
                    ' day's file.
                    IO.File.AppendAllText(Path.Combine(_Settings.LoggingPath, $"OCP_{_StationId}_{Date.Now:yyyyMMdd}.log"), $"{Date.Now:HH:mm:ss} {line}{Environment.NewLine}")
                End SyncLock
            Catch ex As Exception
                ' The error is reported, not rethrown, so a failed write never stops the caller.
                DebugCode.ReportError("Writing the station log", ex, True)
            End Try
        End Sub

    End Class

End Namespace
