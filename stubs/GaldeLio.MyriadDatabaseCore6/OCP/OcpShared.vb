' Stand-in for GaldeLio.MyriadDatabaseCore6's OcpShared (Myriad database library): the licence rule
' for outputs and output settings read from a custom output's .ini file.
' Licence: outside pro mode (which the stand-in licence never grants) only one output of each of
' the standard types (HTTP, IP/serial, file/FTP, GaldeLio) is allowed per station.
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs

Namespace OCP

  Public Class OcpShared

    Private Shared ReadOnly StandardTypes As OutputTypeEnum() = {OutputTypeEnum.Http, OutputTypeEnum.IpSerial, OutputTypeEnum.FileFtp, OutputTypeEnum.GaldeLio}

    Private Shared ReadOnly PremadeTypes As OutputTypeEnum() = {OutputTypeEnum.Http, OutputTypeEnum.IpSerial, OutputTypeEnum.FileFtp, OutputTypeEnum.GaldeLio,
                                                                  OutputTypeEnum.Dab, OutputTypeEnum.ArqivaDab, OutputTypeEnum.DABify}

    ''' <summary>
    ''' The premade output types, then the custom outputs (CustomOutputs\*.ini beside the program,
    ''' [General] Name and Type); IsAvailable tells whether the licence allows one more of each.
    ''' </summary>
    Public Shared Function GetOutputTypesAsync(isProMode As Boolean, summary As Dictionary(Of OutputTypeEnum, Integer)) As Threading.Tasks.Task(Of List(Of OutputTypeInfo))
      Return Threading.Tasks.Task.Run(
        Function()
          Dim allowed = Function(t As OutputTypeEnum)
                          Dim plusOne = New Dictionary(Of OutputTypeEnum, Integer)(If(summary, New Dictionary(Of OutputTypeEnum, Integer)))
                          plusOne(t) = If(plusOne.ContainsKey(t), plusOne(t), 0) + 1
                          Return IsOutputAllowed(isProMode, plusOne, t, OutputTypeEnum.None, "") = OutputIsAllowedResultEnum.Allowed
                        End Function
          Dim result = PremadeTypes.Select(Function(t) New OutputTypeInfo With {.Type = t, .TypeInfoType = OutputTypeInfo.TypeInfoEnum.PremadeOutput,
                                                                                 .Text = GaldeLio.Common6.EnumFunctions.EnumDescription(t), .IsAvailable = allowed(t)}).ToList
          Dim folder = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CustomOutputs")
          If IO.Directory.Exists(folder) Then
            For Each file In IO.Directory.GetFiles(folder, "*.ini")
              Dim ini As New cINIFile(file)
              Dim type As OutputTypeEnum
              If Not [Enum].TryParse(ini.ReadString("General", "Type", ""), True, type) Then Continue For
              result.Add(New OutputTypeInfo With {.Type = type, .TypeInfoType = OutputTypeInfo.TypeInfoEnum.VBControl, .IniFilename = file,
                                                  .Text = ini.ReadString("General", "Name", IO.Path.GetFileNameWithoutExtension(file)), .IsAvailable = allowed(type)})
            Next
          End If
          Return result
        End Function)
    End Function

    ''' <summary>
    ''' Passwords of the previous OCP version are stored encoded; the stand-in has no decoder, so
    ''' an imported password comes back empty (and a password to encode is kept as it is).
    ''' </summary>
    Public Shared Function CodeDecode(text As String, decode As Boolean) As String
      Return If(decode, "", text)
    End Function

    ''' <summary>summary: the number of outputs of each type the station has, the checked one included.</summary>
    Public Shared Function IsOutputAllowed(isProMode As Boolean, summary As Dictionary(Of OutputTypeEnum, Integer), outputType As OutputTypeEnum, baseType As OutputTypeEnum, outputTypeReference As String) As OutputIsAllowedResultEnum
      If isProMode Then Return OutputIsAllowedResultEnum.Allowed
      If Not StandardTypes.Contains(outputType) Then Return OutputIsAllowedResultEnum.No
      Dim count As Integer
      If summary IsNot Nothing Then summary.TryGetValue(outputType, count)
      Return If(count <= 1, OutputIsAllowedResultEnum.Allowed, OutputIsAllowedResultEnum.No)
    End Function

    ''' <summary>Settings from a custom output's .ini file: [General] Name, [Settings] keys; Nothing for other types.</summary>
    Public Shared Function CreateSettingsFromFile(outputType As OutputTypeEnum, iniFile As cINIFile, silentMode As Boolean) As OcpOutputSettingsBase
      Dim result As OcpOutputSettingsBase
      Select Case outputType
        Case OutputTypeEnum.Http
          result = New HttpOutputSettings With {
            .Host = iniFile.ReadString("Settings", "Host", ""),
            .Port = iniFile.ReadInteger("Settings", "Port", 80),
            .Url = iniFile.ReadString("Settings", "Url", ""),
            .Method = CType(iniFile.ReadInteger("Settings", "Method", 0), HttpOutputSettings.HttpRequestTypeEnum),
            .Protocol = CType(iniFile.ReadInteger("Settings", "Protocol", 0), HttpOutputSettings.HttpProtocolEnum)}
        Case OutputTypeEnum.IpSerial
          result = New IpSerialOutputSettings With {
            .Mode = CType(iniFile.ReadInteger("Settings", "Mode", 1), IpSerialOutputSettings.IpSerialTypeEnum),
            .NetworkAddress = iniFile.ReadString("Settings", "NetworkAddress", ""),
            .NetworkPort = iniFile.ReadInteger("Settings", "NetworkPort", 0),
            .ComPort = iniFile.ReadString("Settings", "ComPort", "COM1"),
            .SerialSettings = iniFile.ReadString("Settings", "SerialSettings", "9600,8,0,1")}
        Case Else
          Return Nothing
      End Select
      result.Name = iniFile.ReadString("General", "Name", "")
      result.OutputTypeReference = result.Name
      result.BaseOutputType = outputType
      result.SimpleTextFormat = iniFile.ReadString("Settings", "Format", "")
      Return result
    End Function

  End Class

End Namespace
