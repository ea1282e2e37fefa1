Imports System.ComponentModel
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable
    Implements IMediaSyncGroupCallback
    Implements IFileSystemOperationCallback
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Handlers for log text get the raising object and one AppLogItemStruct entry.
    ''' </summary>
    Public Delegate Sub LogTextEventHandler(sender As Object, item As AppLogItemStruct)

    Private Const ClassName As String = NameOf(PlayoutBackupSyncProvider)
    ''' <summary>The top folder on every destination.</summary>
    Private Const ROOT_FOLDER As String = "Myriad6"
    ''' <summary>The debug level EnterMethod reports.</summary>
    Private DebugMode As Common6.DebugMode

    ''' <summary>A new file name in the temp folder, matching what CleanupTempFiles deletes.</summary>
    Private Function GetTempFilename(extension As String) As String
        IO.Directory.CreateDirectory(Settings.TempFolder)
        Return IO.Path.Combine(Settings.TempFolder, $"PlayoutBackup_{Guid.NewGuid():N}{extension}")
    End Function

    ''' <summary>SQL backups go to every destination that is signed in.</summary>
    Private Function IsFileSystemSuitableForDBBackup(fs As FileSystem) As Boolean
        Return fs.Settings.IsAuthenticated
    End Function

End Class
End Namespace
