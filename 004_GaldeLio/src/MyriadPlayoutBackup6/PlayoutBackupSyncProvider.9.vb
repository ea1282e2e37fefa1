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

End Class
End Namespace
