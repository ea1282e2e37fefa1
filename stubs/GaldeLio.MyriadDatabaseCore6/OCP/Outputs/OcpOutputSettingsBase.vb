' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output settings (Myriad database, can't be had):
' what every output keeps: name, format string, alternate strings, limits and credentials; the settings
' the output windows bind raise PropertyChanged.
Namespace OCP.Outputs

  Public MustInherit Class OcpOutputSettingsBase
    Inherits Common6.NotifyingSettings

    Protected Sub New(outputType As OutputTypeEnum)
      Me.OutputType = outputType
    End Sub

    ''' <summary>The type of output these settings are for.</summary>
    Public ReadOnly Property OutputType As OutputTypeEnum

    Private _Name As String = ""
    Public Property Name As String
      Get
        Return _Name
      End Get
      Set(value As String)
        SetField(_Name, value)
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

    Private _AppendText As String = ""
    Public Property AppendText As String
      Get
        Return _AppendText
      End Get
      Set(value As String)
        SetField(_AppendText, value)
      End Set
    End Property
    Public Property AlternateStrings As New List(Of String)
    Private _OnlySendAlternateStringWhenEmpty As Boolean = True
    Public Property OnlySendAlternateStringWhenEmpty As Boolean
      Get
        Return _OnlySendAlternateStringWhenEmpty
      End Get
      Set(value As Boolean)
        SetField(_OnlySendAlternateStringWhenEmpty, value)
      End Set
    End Property

    Private _UseMaxChars As Boolean
    Public Property UseMaxChars As Boolean
      Get
        Return _UseMaxChars
      End Get
      Set(value As Boolean)
        SetField(_UseMaxChars, value)
      End Set
    End Property

    Private _MaxChars As Integer
    Public Property MaxChars As Integer
      Get
        Return _MaxChars
      End Get
      Set(value As Integer)
        SetField(_MaxChars, value)
      End Set
    End Property
    Public Property UpdateOnlyOnChange As Boolean
    Public Property UpdateWhenEmpty As Boolean
    Private _RequireCredentials As Boolean
    Public Property RequireCredentials As Boolean
      Get
        Return _RequireCredentials
      End Get
      Set(value As Boolean)
        SetField(_RequireCredentials, value)
      End Set
    End Property

    Private _Username As String = ""
    Public Property Username As String
      Get
        Return _Username
      End Get
      Set(value As String)
        SetField(_Username, value)
      End Set
    End Property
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
