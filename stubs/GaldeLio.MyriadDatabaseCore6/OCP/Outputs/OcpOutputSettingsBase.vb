' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' what every output keeps: name, format string, alternate strings, limits and credentials.
Namespace OCP.Outputs

  Public MustInherit Class OcpOutputSettingsBase

    Protected Sub New(outputType As OutputTypeEnum)
      Me.OutputType = outputType
    End Sub

    ''' <summary>The type of output these settings are for.</summary>
    Public ReadOnly Property OutputType As OutputTypeEnum

    Public Property Name As String = ""
    Public Property SimpleTextFormat As String = ""
    Public Property AppendText As String = ""
    Public Property AlternateStrings As New List(Of String)
    Public Property OnlySendAlternateStringWhenEmpty As Boolean = True
    Public Property UseMaxChars As Boolean
    Public Property MaxChars As Integer
    Public Property UpdateOnlyOnChange As Boolean
    Public Property UpdateWhenEmpty As Boolean
    Public Property RequireCredentials As Boolean
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property SEImportedFrom As String = ""
    Public Property BaseOutputType As OutputTypeEnum
    Public Property OutputTypeReference As String = ""
    Public Property DBReference As Integer

    ''' <summary>Throws an exception naming the first setting that is not valid.</summary>
    Public Overridable Sub ValidateSettings()
      If UseMaxChars AndAlso MaxChars < 1 Then Throw New ArgumentException("The maximum number of characters must be at least 1.")
      If RequireCredentials AndAlso String.IsNullOrWhiteSpace(Username) Then Throw New ArgumentException("A user name is required.")
    End Sub

    Protected Shared Sub ValidateHostPort(host As String, port As Integer)
      If String.IsNullOrWhiteSpace(host) Then Throw New ArgumentException("A host name or address is required.")
      If port < 1 OrElse port > 65535 Then Throw New ArgumentException("The port must be between 1 and 65535.")
    End Sub

  End Class

End Namespace
