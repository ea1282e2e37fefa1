' Stand-in for the database library's Azure (cloud station) storage: no cloud connection can be had
' here, so it is never connected.
Namespace AzureMethods

  Partial Public Class AzureStorage

    Public Shared ReadOnly Property IsConnected As Boolean = False
    Public Shared ReadOnly Property StationName As String = ""
    Public Shared ReadOnly Property CurrentSettings As New AzureSettings

  End Class

End Namespace
