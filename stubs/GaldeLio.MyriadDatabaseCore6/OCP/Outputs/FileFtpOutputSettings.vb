' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' files written from templates and optionally published to an FTP server; a file's settings raise
' PropertyChanged.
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
    Inherits Common6.NotifyingSettings

    Private _SourceFile As String = ""
    Public Property SourceFile As String
      Get
        Return _SourceFile
      End Get
      Set(value As String)
        SetField(_SourceFile, value)
      End Set
    End Property

    Private _DestinationFile As String = ""
    Public Property DestinationFile As String
      Get
        Return _DestinationFile
      End Get
      Set(value As String)
        SetField(_DestinationFile, value)
      End Set
    End Property

    Private _SimpleTextFormat As String = ""
    Public Property SimpleTextFormat As String
      Get
        Return _SimpleTextFormat
      End Get
      Set(value As String)
        SetField(_SimpleTextFormat, value)
      End Set
    End Property

    Private _AddNoCacheTags As Boolean
    Public Property AddNoCacheTags As Boolean
      Get
        Return _AddNoCacheTags
      End Get
      Set(value As Boolean)
        SetField(_AddNoCacheTags, value)
      End Set
    End Property

    Private _AddRefreshTag As Boolean
    Public Property AddRefreshTag As Boolean
      Get
        Return _AddRefreshTag
      End Get
      Set(value As Boolean)
        SetField(_AddRefreshTag, value)
      End Set
    End Property

    Private _RefreshTagValue As Integer = 30
    Public Property RefreshTagValue As Integer
      Get
        Return _RefreshTagValue
      End Get
      Set(value As Integer)
        SetField(_RefreshTagValue, value)
      End Set
    End Property

    Private _CreateNumberedVersions As Boolean
    Public Property CreateNumberedVersions As Boolean
      Get
        Return _CreateNumberedVersions
      End Get
      Set(value As Boolean)
        SetField(_CreateNumberedVersions, value)
      End Set
    End Property

    Public Sub ValidateSettings(isFtpServer As Boolean)
      If String.IsNullOrWhiteSpace(DestinationFile) Then Throw New ArgumentException("A destination file is required.")
      If String.IsNullOrWhiteSpace(SourceFile) AndAlso String.IsNullOrWhiteSpace(SimpleTextFormat) Then Throw New ArgumentException("A source file or a text format is required.")
    End Sub
  End Class

End Namespace
