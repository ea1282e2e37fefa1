Imports System.IO
Imports FluentFTP
Imports GaldeLio.MyriadCore6.Ocp
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.Outputs

Namespace Outputs

    ''' <summary>
    ''' Writes each file: the source file (a template) with its tags filled in, or the file's text
    ''' format when it has no source file, to the destination file in the chosen text encoding. With
    ''' PublishToFtp on, each written file is then uploaded to the FTP server's root folder (through the
    ''' HTTP proxy when one is set). A file
    ''' may also get no-cache and refresh meta tags and a numbered copy (name1.ext, name2.ext, ...).
    ''' </summary>
    Public Class FileFtpOutput
        Inherits OcpOutputBase

        ''' <summary>
        ''' The base settings start as FileFtpOutputSettings so the shadowed Settings cast works
        ''' before stored settings are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.Settings = New FileFtpOutputSettings With {.BaseOutputType = OutputTypeEnum.FileFtp}
        End Sub

        Public Shadows Property Settings As FileFtpOutputSettings
            Get
                Return CType(MyBase.Settings, FileFtpOutputSettings)
            End Get
            Set(value As FileFtpOutputSettings)
                MyBase.Settings = value
            End Set
        End Property

        Public Overrides ReadOnly Property OutputType As OutputTypeEnum
            Get
                Return OutputTypeEnum.FileFtp
            End Get
        End Property

        Public Overrides ReadOnly Property OutputClass As OcpOutputClassEnum
            Get
                Return OcpOutputClassEnum.File
            End Get
        End Property

        Public Overrides ReadOnly Property DestinationText As String
            Get
                ' Only file names are shown; their folders are left out.
                Dim files = String.Join(", ", Settings.Files.Select(Function(f) Path.GetFileName(f.DestinationFile)))
                Return If(Settings.PublishToFtp, $"{files} (FTP {Settings.FtpServer})", files)
            End Get
        End Property

        ''' <summary>Every file's template, so that a change in any file's text counts as a change.</summary>
        Protected Overrides ReadOnly Property FormatString As String
            Get
                ' Template files are read from disk each time this is read, so edits to a source
                ' file are seen.
                Return String.Join(vbLf, Settings.Files.Select(AddressOf Template))
            End Get
        End Property

        Protected Overrides Function HasContent(text As String) As Boolean
            ' The text is ignored: the output has content whenever it has at least one file, even
            ' if every template fills in empty.
            Return Settings.Files.Count > 0
        End Function

        Private Shared Function Template(file As FileFtpFileSettings) As String
            ' A blank or missing source file falls back to the file's SimpleTextFormat.
            If Not String.IsNullOrWhiteSpace(file.SourceFile) AndAlso IO.File.Exists(file.SourceFile) Then Return IO.File.ReadAllText(file.SourceFile)
            Return file.SimpleTextFormat
        End Function

        Private ReadOnly Property FileEncoding As System.Text.Encoding
            Get
                Select Case Settings.TextEncoding
                    Case FileFtpOutputSettings.TextEncodingEnum.Ansi : Return System.Text.Encoding.Default
                    Case FileFtpOutputSettings.TextEncodingEnum.Unicode : Return System.Text.Encoding.Unicode
                    Case FileFtpOutputSettings.TextEncodingEnum.Ascii : Return System.Text.Encoding.ASCII
                    ' Any other setting writes UTF-8 without a byte order mark.
                    Case Else : Return New System.Text.UTF8Encoding(False)
                End Select
            End Get
        End Property

        Protected Overrides Async Function SendAsync(text As String) As Task(Of OutputStatus)
            Dim written As New List(Of String)
            For Each file In Settings.Files
                ' The check ignores case, so ".HTML" also gets XML encoding of tag values.
                Dim isXml = {".xml", ".htm", ".html"}.Contains(Path.GetExtension(file.DestinationFile).ToLowerInvariant)
                ' The meta tags are added after the tags are filled in, so tag processing never
                ' touches them.
                Dim contents = AddHeadTags(ProcessFormat(Template(file), If(isXml, OcpStringEncodingEnum.Xml, OcpStringEncodingEnum.None)), file)
                Dim folder = Path.GetDirectoryName(file.DestinationFile)
                ' A bare file name gives an empty folder and is written to the current directory;
                ' CreateDirectory is skipped because it rejects an empty path.
                If folder <> "" Then Directory.CreateDirectory(folder)
                IO.File.WriteAllText(file.DestinationFile, contents, FileEncoding)
                written.Add(file.DestinationFile)
                If file.CreateNumberedVersions Then
                    ' The copy takes the number this send will have: on the first send now.html
                    ' also writes now1.html, then now2.html on the next; every file in one send
                    ' shares that number.
                    Dim numbered = Path.Combine(folder, Path.GetFileNameWithoutExtension(file.DestinationFile) & (_UpdateNumber + 1) & Path.GetExtension(file.DestinationFile))
                    IO.File.WriteAllText(numbered, contents, FileEncoding)
                    written.Add(numbered)
                End If
            Next
            ' If any file write throws, the counter is not advanced and the next send reuses the
            ' number.
            _UpdateNumber += 1
            ' The upload starts only after every local file is written; an upload failure throws,
            ' so no status is returned.
            If Settings.PublishToFtp Then Await UploadAsync(written)
            Return New OutputStatus(0, $"Wrote {String.Join(", ", written)}{If(Settings.PublishToFtp, " and uploaded them to " & Settings.FtpServer, "")}", text)
        End Function

        ''' <summary>
        ''' Held only in this object and starts at 0, so numbering restarts at 1 for a new output
        ''' object.
        ''' </summary>
        Private _UpdateNumber As Integer

        ''' <summary>The no-cache and refresh meta tags a file asks for, put after &lt;head&gt; (or first when there is none).</summary>
        Private Shared Function AddHeadTags(contents As String, file As FileFtpFileSettings) As String
            Dim tags = ""
            If file.AddNoCacheTags Then tags &= "<meta http-equiv=""Cache-Control"" content=""no-cache""><meta http-equiv=""Pragma"" content=""no-cache""><meta http-equiv=""Expires"" content=""0"">"
            If file.AddRefreshTag Then tags &= $"<meta http-equiv=""refresh"" content=""{file.RefreshTagValue}"">"
            If tags = "" Then Return contents
            ' Only a bare "<head>" is found; "<head lang=en>" is not matched, so the tags are put
            ' at the start instead.
            Dim head = contents.IndexOf("<head>", StringComparison.OrdinalIgnoreCase)
            ' The 6 added to the index is the length of "<head>", so the tags go right after it.
            Return If(head < 0, tags & contents, contents.Insert(head + 6, tags))
        End Function

        Private Async Function UploadAsync(files As List(Of String)) As Task
            ' With no credentials required, both the user and the password are "anonymous".
            Dim user = If(Settings.RequireCredentials, Settings.Username, "anonymous")
            Dim password = If(Settings.RequireCredentials, Settings.Password, "anonymous")
            Dim ftp As AsyncFtpClient
            If Settings.UseProxyServer Then
                ftp = New FluentFTP.Proxy.AsyncProxy.AsyncFtpClientHttp11Proxy(New FtpProxyProfile With {
                    .ProxyHost = Settings.ProxyServer, .ProxyPort = Settings.ProxyPort, .FtpHost = Settings.FtpServer, .FtpPort = Settings.FtpPort,
                    .FtpCredentials = New Net.NetworkCredential(user, password)})
            Else
                ftp = New AsyncFtpClient(Settings.FtpServer, user, password, Settings.FtpPort)
            End If
            Using client = ftp
                ' Passive mode picks the passive family and otherwise the active family, each with
                ' FluentFTP's automatic choice inside it.
                client.Config.DataConnectionType = If(Settings.UsePassiveMode, FtpDataConnectionType.AutoPassive, FtpDataConnectionType.AutoActive)
                ' Any other protocol leaves FluentFTP's default encryption setting.
                Select Case Settings.FtpProtocol
                    Case FileFtpOutputSettings.FtpProtocolEnum.FtpsExplicit : client.Config.EncryptionMode = FtpEncryptionMode.Explicit
                    Case FileFtpOutputSettings.FtpProtocolEnum.FtpsImplicit : client.Config.EncryptionMode = FtpEncryptionMode.Implicit
                End Select
                Await client.Connect()
                For Each file In files
                    ' Every file, numbered copies included, goes to the server's root under its
                    ' bare name, so files from different folders with the same name land on the
                    ' same remote file; with overwriting off an existing file is skipped, which is
                    ' not a failure.
                    Dim result = Await client.UploadFile(file, "/" & Path.GetFileName(file), If(Settings.OverwriteFiles, FtpRemoteExists.Overwrite, FtpRemoteExists.Skip))
                    ' A failed upload throws and stops the remaining uploads; Disconnect is
                    ' skipped, but Using still disposes the client.
                    If result = FtpStatus.Failed Then Throw New IOException($"Uploading {file} to {Settings.FtpServer} failed.")
                Next
                Await client.Disconnect()
            End Using
        End Function

    End Class

End Namespace
