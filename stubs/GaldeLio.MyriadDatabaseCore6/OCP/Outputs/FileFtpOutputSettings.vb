' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' files written from templates and optionally published to an FTP server.
Imports System.Collections.ObjectModel

Namespace OCP.Outputs

  Public Class FileFtpOutputSettings
    Inherits OcpOutputSettingsBase

    Public Sub New()
      MyBase.New(OutputTypeEnum.FileFtp)
    End Sub

    Public Enum TextEncodingEnum
      Ansi
      Utf8
      Unicode
      Ascii
    End Enum

    Public Enum FtpProtocolEnum
      Ftp
      FtpsExplicit
      FtpsImplicit
    End Enum

    Public Property TextEncoding As TextEncodingEnum = TextEncodingEnum.Utf8
    Public Property FtpProtocol As FtpProtocolEnum
    Public Property PublishToFtp As Boolean
    Public Property FtpServer As String = ""
    Public Property FtpPort As Integer = 21
    Public Property UsePassiveMode As Boolean = True
    Public Property UseProxyServer As Boolean
    Public Property ProxyServer As String = ""
    Public Property ProxyPort As Integer
    Public Property CopyAdditionalFiles As Boolean
    Public Property OverwriteFiles As Boolean = True
    Public Property Files As New ObservableCollection(Of FileFtpFileSettings)

    Public Overrides Sub ValidateSettings()
      MyBase.ValidateSettings()
      If PublishToFtp Then ValidateHostPort(FtpServer, FtpPort)
      For Each f In Files
        f.ValidateSettings(PublishToFtp)
      Next
    End Sub

  End Class

  Public Class FileFtpFileSettings
    Public Property SourceFile As String = ""
    Public Property DestinationFile As String = ""
    Public Property SimpleTextFormat As String = ""
    Public Property AddNoCacheTags As Boolean
    Public Property AddRefreshTag As Boolean
    Public Property RefreshTagValue As Integer = 30
    Public Property CreateNumberedVersions As Boolean

    Public Sub ValidateSettings(isFtpServer As Boolean)
      If String.IsNullOrWhiteSpace(DestinationFile) Then Throw New ArgumentException("A destination file is required.")
      If String.IsNullOrWhiteSpace(SourceFile) AndAlso String.IsNullOrWhiteSpace(SimpleTextFormat) Then Throw New ArgumentException("A source file or a text format is required.")
    End Sub
  End Class

End Namespace
