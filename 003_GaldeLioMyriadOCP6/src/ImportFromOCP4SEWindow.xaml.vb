' Lists the output configurations stored under a legacy registry profile in HKEY_LOCAL_MACHINE,
' lets the user tick some of them, and turns each ticked one into a new output settings object
' that is saved to the database and added to the station. On Loaded, ReadLegacyOutputs walks the
' registry and fills LegacyOutputs, which the list view shows. Space or a double-click toggles the
' selected row. OK reopens each ticked row's registry key at RegKeyPath and builds settings for it
' by type. OCPStation must be set before the window loads, because both the filter and the import
' read it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6.Outputs
Imports Microsoft.Win32
Imports System.IO.Ports
Imports Telerik.Windows.Controls

Public Class ImportFromOCP4SEWindow
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the name it is given; both property setters pass their own
    ''' property name as a literal string.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Private _OCPStation As OCP.OCPStation
    ''' <summary>
    ''' Must be assigned before the window loads, since ReadLegacyOutputs reads IsProMode and
    ''' GetOutputsSummary from it and OK adds the outputs to it.
    ''' </summary>
    Public Property OCPStation As OCP.OCPStation
        Get
            Return Me._OCPStation
        End Get
        Set(value As OCP.OCPStation)
            ' Raises a change only when the value differs by Equals, or when nothing is stored
            ' yet. In that case a Nothing value is stored and still raises.
            If (Me._OCPStation Is Nothing OrElse Not Me._OCPStation.Equals(value)) Then
                Me._OCPStation = value
                NotifyPropertyChanged("OCPStation")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Walks three levels of keys: profile, then instance subkeys, then output-type subkeys
    ''' (Custom, DAB, Encoder, FileFTP, HTTP, Serial), and each output subkey below those. It makes
    ''' one LegacyOutput per accepted output subkey, stamps it with its type key name, drops outputs
    ''' the station may not have in non-pro mode, and publishes the rows sorted by ServiceName and
    ''' then Name.
    ''' </summary>
    Public Sub ReadLegacyOutputs()
        ' The profile name from the application's OCP settings picks which profile subkey is read.
        Dim ocpRegBase As String = "SOFTWARE\PrinoVik\Myriad OCP v4\Profiles\" & My.Application.OcpSettings.ProfileName
        ' The Lazy list is only created on its first Value access, which happens at the first Add.
        ' IsValueCreated therefore tells whether any output has been accepted so far.
        Dim result = New Lazy(Of List(Of LegacyOutput))

        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ocpRegBase, False)
            Dim ocpInstanceNames As String() = regKey.GetSubKeyNames()

            For Each instanceName As String In ocpInstanceNames
                Using ocpInstanceKey As RegistryKey = Registry.LocalMachine.OpenSubKey(ocpRegBase & "\" & instanceName, False)

                    ' Falls back to the instance key's own name when the instance has no
                    ' ServiceName value.
                    Dim serviceName As String = CType(ocpInstanceKey.GetValue("ServiceName", instanceName), String)

                    Dim outputTypeNames As String() = ocpInstanceKey.GetSubKeyNames()

                    For Each outputTypeName As String In outputTypeNames
                        Dim output As LegacyOutput = Nothing
                        ' Records where this type's rows will start in the list. For example, with
                        ' 3 rows already present and 2 added under this key, Skip(3) at the end of
                        ' the pass yields just those 2 rows for TypeDesc stamping. Reading Count
                        ' only when the list exists keeps it from being created early.
                        Dim firstOfType = If(result.IsValueCreated, result.Value.Count, 0)

                        ' The type key name is matched upper-cased. The cases then reopen the key
                        ' with fixed casing such as "Custom", which works because registry key
                        ' names are not case-sensitive.
                        Select Case outputTypeName.ToUpper
                            Case "CUSTOM"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\Custom", False)

                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {.ServiceName = serviceName, .RegKeyName = outputSubKeyName}
                                        Dim outputInfoStr As String = ""

                                        Using customOutputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\Custom\{outputSubKeyName}", False)

                                            ' A non-blank URL value is preferred. Address is only
                                            ' used when URL is missing or whitespace.
                                            outputInfoStr = customOutputKey.GetValue("URL", "")
                                            If String.IsNullOrWhiteSpace(outputInfoStr) Then
                                                outputInfoStr = customOutputKey.GetValue("Address", "")
                                            End If

                                            Dim shortName As String = CType(customOutputKey.GetValue("ShortName", ""), String)

                                            ' Looks for "<ShortName>.ini" in the CustomOutputs
                                            ' folder beside the application. If that file is
                                            ' missing and ShortName does not already start with
                                            ' BR, it tries the BR-prefixed file instead. For
                                            ' example, ShortName "XYZ" tries XYZ.ini and then
                                            ' BRXYZ.ini.
                                            Dim cusOutputTypeFilePath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "CustomOutputs", $"{shortName}.ini")
                                            If Not shortName.StartsWith("BR", StringComparison.InvariantCultureIgnoreCase) AndAlso Not IO.File.Exists(cusOutputTypeFilePath) Then
                                                cusOutputTypeFilePath = IO.Path.Combine(My.Application.Info.DirectoryPath, "CustomOutputs", $"BR{shortName}.ini")
                                            End If

                                            ' A custom output with no matching ini file is not
                                            ' listed at all.
                                            If IO.File.Exists(cusOutputTypeFilePath) Then
                                                Dim customOutputTypeFile As New MyriadDatabaseCore6.cINIFile(cusOutputTypeFilePath)
                                                ' The output's real type number comes from the Type
                                                ' entry in the ini file's General section, with 0 as
                                                ' the default.
                                                Dim outputTypeNumber As MyriadDatabaseCore6.OCP.OutputTypeEnum = CType(Val(customOutputTypeFile.ReadInteger("General", "Type", 0)), MyriadDatabaseCore6.OCP.OutputTypeEnum)
                                                ' The name comes from the ini file first, then from
                                                ' the registry ShortName, and then from the literal
                                                ' "Unnamed output".
                                                output.Name = customOutputTypeFile.ReadString("General", "Name", "")
                                                If String.IsNullOrWhiteSpace(output.Name) Then
                                                    output.Name = CType(customOutputKey.GetValue("ShortName", "Unnamed output"), String)
                                                End If
                                                ' The reference is the resolved ini file's name,
                                                ' including any BR prefix that was added. For
                                                ' example, BRXYZ.ini gives "BRXYZ".
                                                output.OutputTypeReference = IO.Path.GetFileNameWithoutExtension(cusOutputTypeFilePath)

                                                ' Rows whose ini type number is not a defined enum
                                                ' member are dropped. Accepted rows keep the ini
                                                ' type as OutputType and are marked with base type
                                                ' Custom, so OK imports them through the case for
                                                ' that type.
                                                If [Enum].IsDefined(outputTypeNumber.GetType(), outputTypeNumber) Then
                                                    output.OutputType = outputTypeNumber
                                                    output.BaseOutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.Custom
                                                    output.Info = outputInfoStr
                                                    output.RegKeyPath = $"{ocpRegBase}\{instanceName}\Custom\{outputSubKeyName}"
                                                    result.Value.Add(output)
                                                End If

                                            End If

                                        End Using
                                    Next
                                End Using
                            Case "DAB"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\DAB", False)
                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {
                                            .ServiceName = serviceName,
                                            .RegKeyName = outputSubKeyName,
                                            .Name = "DAB"}
                                        Dim outputInfoStr As String = ""

                                        Using outputTypeKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\DAB\{outputSubKeyName}", False)
                                            outputInfoStr = outputTypeKey.GetValue("ServerName", "127.0.0.1") &
                                                            ":" & outputTypeKey.GetValue("ServerPort", 0)

                                            outputInfoStr &= $" ({ outputTypeKey.GetValue("ServiceName", "Unnamed Service") })"
                                        End Using

                                        output.Info = outputInfoStr

                                        output.RegKeyPath = $"{ocpRegBase}\{instanceName}\DAB\{outputSubKeyName}"
                                        output.OutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.DAB
                                        output.OutputTypeReference = "DAB"
                                        result.Value.Add(output)
                                    Next
                                End Using
                            ' EncodeType defaults to 3. Type 2 is shown as Shoutcast and type 3 as
                            ' Icecast. Any other value leaves Info empty and OutputTypeReference
                            ' unset, but the row is still listed.
                            Case "ENCODER"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\Encoder", False)
                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {
                                            .ServiceName = serviceName,
                                            .RegKeyName = outputSubKeyName,
                                            .Name = "Encoder"}
                                        Dim outputInfoStr As String = ""

                                        Using outputTypeKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\Encoder\{outputSubKeyName}", False)

                                            Dim encoderType As Double = Val(outputTypeKey.GetValue("EncodeType", 3))

                                            If encoderType = 2 Then
                                                outputInfoStr = "Shoutcast: " & outputTypeKey.GetValue("CastServerName", "") &
                                                            ":" & outputTypeKey.GetValue("CastServerPort", 0)
                                                output.OutputTypeReference = "http"
                                            ElseIf encoderType = 3 Then
                                                ' The mount point is appended directly after the
                                                ' port. For example, host "h", port 8000 and mount
                                                ' "/live" give "Icecast: h:8000/live".
                                                outputInfoStr = "Icecast: " & outputTypeKey.GetValue("CastServerName", "") &
                                                            ":" & outputTypeKey.GetValue("CastServerPort", 0) & outputTypeKey.GetValue("CastMountPoint", "")
                                                output.OutputTypeReference = "Icecast"
                                            End If
                                        End Using

                                        output.Info = outputInfoStr

                                        output.RegKeyPath = $"{ocpRegBase}\{instanceName}\Encoder\{outputSubKeyName}"
                                        output.OutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.Encoder
                                        ' The Custom base type set here makes OK's import keep the
                                        ' reference built in the Encoder case instead of replacing
                                        ' it with the row's.
                                        output.BaseOutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.Custom
                                        result.Value.Add(output)
                                    Next
                                End Using
                            ' Facebook and Twitter keys are recognised but produce no rows.
                            Case "FACEBOOK", "TWITTER"
                            Case "FILEFTP"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\FileFTP", False)
                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {
                                            .ServiceName = serviceName,
                                            .RegKeyName = outputSubKeyName,
                                            .Name = "File/FTP"}
                                        Dim outputInfoStr As String = ""

                                        Using outputTypeKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\FileFTP\{outputSubKeyName}", False)
                                            ' For File/FTP rows, the summary is the SourceFilename
                                            ' value stored directly on the output key.
                                            outputInfoStr = outputTypeKey.GetValue("SourceFilename", "")
                                        End Using

                                        output.Info = outputInfoStr

                                        output.RegKeyPath = $"{ocpRegBase}\{instanceName}\FileFTP\{outputSubKeyName}"
                                        output.OutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.FileFTP
                                        output.OutputTypeReference = "File/FTP"
                                        result.Value.Add(output)
                                    Next
                                End Using
                            Case "HTTP"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\HTTP", False)
                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {
                                            .ServiceName = serviceName,
                                            .RegKeyName = outputSubKeyName,
                                            .Name = "HTTP"}
                                        Dim outputInfoStr As String = ""

                                        Using outputTypeKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\HTTP\{outputSubKeyName}", False)
                                            ' ServerName and URL are joined with no separator. For
                                            ' example, "host" and "/now" show as "host/now".
                                            outputInfoStr = outputTypeKey.GetValue("ServerName", "") & outputTypeKey.GetValue("URL", "")
                                        End Using

                                        output.Info = outputInfoStr

                                        output.RegKeyPath = $"{ocpRegBase}\{instanceName}\HTTP\{outputSubKeyName}"
                                        output.OutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.HTTP
                                        output.OutputTypeReference = "HTTP"
                                        result.Value.Add(output)
                                    Next
                                End Using
                            Case "SERIAL"
                                Using outputKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                        $"{ocpRegBase}\{instanceName}\Serial", False)
                                    Dim outputSubKeyNames As String() = outputKey.GetSubKeyNames()

                                    For Each outputSubKeyName In outputSubKeyNames
                                        output = New LegacyOutput() With {
                                            .ServiceName = serviceName,
                                            .RegKeyName = outputSubKeyName,
                                            .Name = "IP/Serial"}
                                        Dim outputInfoStr As String = ""

                                        Using outputTypeKey As RegistryKey = Registry.LocalMachine.OpenSubKey(
                                            $"{ocpRegBase}\{instanceName}\Serial\{outputSubKeyName}", False)
                                            ' Mode 0, which is also the default, is shown as a COM
                                            ' port. For example, Address 3 shows "Serial Port:
                                            ' COM3". Any other mode is shown as TCP/IP with the
                                            ' raw address.
                                            If Val(outputTypeKey.GetValue("Mode", 0)) = 0 Then
                                                outputInfoStr = "Serial Port: COM" & outputTypeKey.GetValue("Address", "")
                                            Else
                                                outputInfoStr = "TCP/IP: " & outputTypeKey.GetValue("Address", "")
                                            End If
                                        End Using

                                        output.Info = outputInfoStr

                                        output.RegKeyPath = $"{ocpRegBase}\{instanceName}\Serial\{outputSubKeyName}"
                                        output.OutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.IPSerial
                                        output.OutputTypeReference = "IP/Serial"
                                        result.Value.Add(output)
                                    Next
                                End Using
                            ' Type keys with any other name add nothing. The stamping step below
                            ' still runs, but it finds no new rows.
                            Case Else
                                'Nothing
                        End Select

                        ' Stamps each row added in this pass with the type key's name in its
                        ' original casing. OK later uses it to build SEImportedFrom.
                        If result.IsValueCreated Then
                            For Each typeOutput In result.Value.Skip(firstOfType)
                                typeOutput.TypeDesc = outputTypeName
                            Next
                        End If
                    Next

                End Using
            Next

        End Using

        If result.IsValueCreated Then
            'filter out any outputs that are no longer allowed
            If Not OCPStation.IsProMode Then
                ' Only runs outside pro mode. It walks backwards so that RemoveAt does not shift
                ' indices still to be visited. Only a result of No removes a row; every other
                ' result keeps it.
                For i = result.Value.Count - 1 To 0 Step -1
                    If OcpShared.IsOutputAllowed(OCPStation.IsProMode,
                            OCPStation.GetOutputsSummary(), result.Value(i).OutputType,
                                                 result.Value(i).BaseOutputType, result.Value(i).OutputTypeReference) =
                            OutputIsAllowedResultEnum.No Then
                        result.Value.RemoveAt(i)
                    End If
                Next
            End If
        End If

        ' Reading Value here creates an empty list when nothing was accepted, so LegacyOutputs
        ' becomes an empty collection rather than staying Nothing.
        Me.LegacyOutputs = New ObservableCollection(Of LegacyOutput)(result.Value.OrderBy(
                                                                         Function(o) o.ServiceName).ThenBy(
                                                                         Function(o) o.Name))
    End Sub

    Private _LegacyOutputs As ObservableCollection(Of LegacyOutput)
    Public Property LegacyOutputs As ObservableCollection(Of LegacyOutput)
        Get
            Return Me._LegacyOutputs
        End Get
        Set(value As ObservableCollection(Of LegacyOutput))
            ' Same change check as OCPStation: it raises only for a different collection or when
            ' none is stored yet.
            If (Me._LegacyOutputs Is Nothing OrElse Not Me._LegacyOutputs.Equals(value)) Then
                Me._LegacyOutputs = value
                NotifyPropertyChanged("LegacyOutputs")
            End If
        End Set
    End Property

    Private Sub ImportFromOCP4SEWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Sets the window's language from the current thread culture, so bound values are
        ' formatted for the user's locale rather than the WPF default.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        HelperWpf.RemoveWindowControlBoxes(Me)
        ' Reading happens at load time, so the list reflects the registry as it is when the window
        ' opens.
        Me.ReadLegacyOutputs()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        ' Setting DialogResult closes a window shown with ShowDialog and reports cancel to the
        ' caller.
        Me.DialogResult = False
    End Sub

    Private Sub ItemsListview_KeyUp(sender As Object, e As KeyEventArgs) Handles ItemsListview.KeyUp
        If e.Key = Key.Space Then
            ' TryCast gives Nothing when no row is selected, and the key press is then ignored.
            Dim legacyOutput As LegacyOutput = TryCast(ItemsListview.SelectedItem, LegacyOutput)
            If legacyOutput IsNot Nothing Then
                legacyOutput.IsChecked = Not legacyOutput.IsChecked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a row toggles it, the same as pressing Space.
    ''' </summary>
    Private Sub ItemsListview_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ItemsListview.MouseDoubleClick
        Dim legacyOutput As LegacyOutput = TryCast(ItemsListview.SelectedItem, LegacyOutput)
        If legacyOutput IsNot Nothing Then
            legacyOutput.IsChecked = Not legacyOutput.IsChecked
        End If
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' Runs once the window has its native handle. The background hook is only attached under
        ' the dark theme.
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
            Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    ''' <summary>
    ''' Imports each ticked row in turn by rereading its registry key, so values changed since the
    ''' list was built are picked up. Each row that gets a settings object is given the common
    ''' fields, checked against the station, written to the database and then added to the station.
    ''' The window closes with True only if the loop is not cut short by a refused output.
    ''' </summary>
    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

        ' The LINQ query is deferred, so Any and the For Each loop each evaluate the IsChecked
        ' flags at that moment.
        Dim selectedOutputs = From o In Me.LegacyOutputs Where o.IsChecked

        If Not selectedOutputs.Any() Then
            ' With nothing ticked, the user sees a warning and the window stays open.
            HelperWpf.TopMostMessageBox.Show(MyriadDatabaseCore6.My.Resources.OCPResources.NotSelectedAnyLegacyOutputsToImportErrorText, GeneralCode.GetApplicationTitle(),
                                             MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        For Each legacyItem As LegacyOutput In selectedOutputs

            Using regKey0 As RegistryKey = Registry.LocalMachine.OpenSubKey(legacyItem.RegKeyPath, False)
                Dim outputSettings As OcpOutputBase = Nothing

                Select Case legacyItem.OutputType
                    ' Custom-derived rows carry the type number read from their ini file, so they
                    ' reach the case for that number. Only a row whose type is Custom itself lands
                    ' here, leaving outputSettings as Nothing so it is skipped below.
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Custom
                        Exit Select
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.DAB
                        Dim dabSettings As New DABOutput
                        Dim altStrings = regKey0.GetValue("AlternateStrings", "").ToString()
                        ' The "{0D}" and "{0A}" markers are rewritten as "%0D" and "%0A", and then
                        ' the value is split on "|". For example, "A{0D}|B" becomes ["A%0D", "B"].
                        ' A missing value gives a list holding one empty string.
                        altStrings = altStrings.Replace("{0D}", "%0D").Replace("{0A}", "%0A")
                        dabSettings.Settings.AlternateStrings = altStrings.Split("|"c).ToList()
                        ' Any value other than 0 turns this on, and a missing value defaults to 1,
                        ' so it is on unless explicitly off.
                        dabSettings.Settings.OnlySendAlternateStringWhenEmpty =
                            Not (Val(regKey0.GetValue("AlternateStringsWhenEmpty", 1)) = 0)
                        dabSettings.Settings.Host = CType(regKey0.GetValue("ServerName", ""), String)
                        dabSettings.Settings.Port = CType(regKey0.GetValue("ServerPort", 0), Integer)
                        dabSettings.Settings.MaxChars = CType(regKey0.GetValue("MaxNumberChars", 0), Integer)
                        dabSettings.Settings.OutputTypeReference = "DAB"
                        dabSettings.Settings.Name = "DAB"
                        ' The stored password passes through CodeDecode before it is assigned.
                        dabSettings.Settings.Password = OcpShared.CodeDecode(CType(regKey0.GetValue("ServicePassword", ""), String), True)
                        dabSettings.Settings.RequireCredentials = False
                        dabSettings.Settings.ServiceName = CType(regKey0.GetValue("ServiceName", ""), String)
                        ' Derived from MaxChars: a missing or 0 MaxNumberChars leaves the limit
                        ' off.
                        dabSettings.Settings.UseMaxChars = dabSettings.Settings.MaxChars > 0

                        outputSettings = dabSettings
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Encoder
                        Dim httpSettings As New HttpOutput
                        ' Only Icecast, or a missing EncodeType, is imported. Mount "/live" gives
                        ' "admin/metadata?mount=/live&mode=updinfo&song=".
                        If Val(regKey0.GetValue("EncodeType", 3)) = 3 Then
                            'Icecast
                            httpSettings.Settings.Url = "admin/metadata?mount=" & regKey0.GetValue("CastMountPoint", "") & "&mode=updinfo&song="
                            ' Setting the base type here means the later check against None does
                            ' not overwrite this reference with the row's "Icecast".
                            httpSettings.Settings.OutputTypeReference = "Icecast"
                            httpSettings.Settings.BaseOutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.Custom
                        Else
                            ' Shoutcast and other encoder types are listed but never imported;
                            ' Continue moves to the next ticked row.
                            Continue For
                        End If
                        httpSettings.Settings.Host = CType(regKey0.GetValue("CastServerName", ""), String)
                        httpSettings.Settings.Port = CType(regKey0.GetValue("CastServerPort", 0), Integer)
                        httpSettings.Settings.Password = OcpShared.CodeDecode(CType(regKey0.GetValue("CastServerPassword", ""), String), True)
                        httpSettings.Settings.RequireCredentials = False
                        ' Defaults to on when OnlySendNewStrings is missing.
                        httpSettings.Settings.UpdateOnlyOnChange =
                            Not (Val(regKey0.GetValue("OnlySendNewStrings", 1)) = 0)

                        outputSettings = httpSettings
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.FileFTP
                        Dim filefeedSettings As New FileFtpOutput
                        filefeedSettings.Settings.CopyAdditionalFiles =
                            Not (Val(regKey0.GetValue("CopyAdditionalFiles", 1)) = 0)
                        filefeedSettings.Settings.OutputTypeReference = "File/FTP"
                        filefeedSettings.Settings.PublishToFtp =
                            Not (Val(regKey0.GetValue("UseFTPServer", 0)) = 0)
                        filefeedSettings.Settings.OverwriteFiles = Not (Val(regKey0.GetValue("AlwaysCopyFiles", 0)) = 0)
                        filefeedSettings.Settings.FtpServer = CType(regKey0.GetValue("FTPServerName", ""), String)
                        ' Val turns the stored port into a number, with 21 used when the value is
                        ' missing.
                        filefeedSettings.Settings.FtpPort = Val(regKey0.GetValue("FTPServerPort", 21))
                        filefeedSettings.Settings.Username = CType(regKey0.GetValue("FTPUsername", ""), String)
                        filefeedSettings.Settings.Password = OcpShared.CodeDecode(CType(regKey0.GetValue("FTPPassword", ""), String), True)
                        ' Credentials are required exactly when the username is a non-empty
                        ' string.
                        filefeedSettings.Settings.RequireCredentials = (filefeedSettings.Settings.Username > "")
                        filefeedSettings.Settings.UseProxyServer = Not (Val(regKey0.GetValue("FTPUseProxy", 0)) = 0)
                        filefeedSettings.Settings.ProxyServer = CType(regKey0.GetValue("FTPProxyName", ""), String)
                        filefeedSettings.Settings.ProxyPort = Val(regKey0.GetValue("FTPProxyPort", 21))
                        filefeedSettings.Settings.UsePassiveMode = Not (Val(regKey0.GetValue("FTPPassiveMode", 1)) = 0)

                        Dim instanceSubKeyNames As String() =
                            regKey0.GetSubKeyNames()

                        ' Each subkey under the File/FTP output key describes one source and
                        ' destination pair, with a default text template when none is stored.
                        For Each instanceSubKeyName As String In instanceSubKeyNames
                            Using regKey1 As RegistryKey =
                                Registry.LocalMachine.OpenSubKey(
                                legacyItem.RegKeyPath & "\" & instanceSubKeyName, False)
                                Dim fileSettings As New FileFtpFileSettings With {
                                    .SourceFile = CType(regKey1.GetValue("SourceFileName", ""), String),
                                    .DestinationFile = CType(regKey1.GetValue("DestinationFileName", ""), String),
                                    .SimpleTextFormat = CType(regKey1.GetValue("SimpleTextFormat",
                                    "[(<OCP_NOW_ITEMTYPE>=Song)<OCP_NOW_ITEMTITLE> by <OCP_NOW_ARTISTNAMES>...<OCP_NOW_NOTES>][(<OCP_NOW_ITEMTYPE>!=Song)<OCP_NOW_ITEMTITLE>]"), String)
                                    }
                                ' A pair missing either its source or its destination is dropped
                                ' without notice.
                                If Not String.IsNullOrWhiteSpace(fileSettings.SourceFile) AndAlso
                                        Not String.IsNullOrWhiteSpace(fileSettings.DestinationFile) Then
                                    filefeedSettings.Settings.Files.Add(fileSettings)
                                End If
                            End Using
                        Next

                        outputSettings = filefeedSettings

                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.HTTP
                        Dim httpSettings As New HttpOutput
                        httpSettings.Settings.OutputTypeReference = "HTTP"
                        httpSettings.Settings.Username = CType(regKey0.GetValue("HTTPUsername", ""), String)
                        httpSettings.Settings.Password = OcpShared.CodeDecode(CType(regKey0.GetValue("HTTPPassword", ""), String), True)
                        ' CBool means any non-zero UseAuthentication value turns credentials on.
                        httpSettings.Settings.RequireCredentials = CBool(regKey0.GetValue("UseAuthentication", 0))
                        httpSettings.Settings.UpdateOnlyOnChange =
                            Not (Val(regKey0.GetValue("OnlySendNewStrings", 0)) = 0)
                        httpSettings.Settings.Url = CType(regKey0.GetValue("URL", ""), String)
                        ' A URL of just "/" is stored as empty.
                        If httpSettings.Settings.Url = "/" Then httpSettings.Settings.Url = ""
                        httpSettings.Settings.Host = CType(regKey0.GetValue("ServerName", ""), String)
                        httpSettings.Settings.UseQueryStringInPostMode =
                            Not (Val(regKey0.GetValue("SendDataAsURLForPost", 0)) = 0)
                        ' ServerType 1 selects HTTPS. Any other value, or a missing one, selects
                        ' HTTP.
                        httpSettings.Settings.Protocol = CType(IIf(Val(regKey0.GetValue("ServerType", 0)) = 1, _
                            HttpOutputSettings.HttpProtocolEnum.Https, HttpOutputSettings.HttpProtocolEnum.Http),  _
                            HttpOutputSettings.HttpProtocolEnum)
                        ' RequestType 1 selects POST. Any other value selects GET.
                        httpSettings.Settings.Method = CType(IIf(Val(regKey0.GetValue("RequestType", 0)) = 1, _
                                                                 HttpOutputSettings.HttpRequestTypeEnum.Post, _
                                                                 HttpOutputSettings.HttpRequestTypeEnum.Get), _
                       HttpOutputSettings.HttpRequestTypeEnum)
                        httpSettings.Settings.Port = CType(regKey0.GetValue("ServerPort", 80), Integer)

                        outputSettings = httpSettings
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.IPSerial
                        Dim serialSettings As New IpSerialOutput
                        serialSettings.Settings.OutputTypeReference = "IP/Serial"
                        ' The stored Mode number is cast straight to the mode enum, and the branch
                        ' below follows it. A value matching none of the listed modes sets no
                        ' address fields.
                        serialSettings.Settings.Mode = CType(Val(regKey0.GetValue("Mode", 0)), IpSerialOutputSettings.IpSerialTypeEnum)
                        Select Case serialSettings.Settings.Mode
                            Case IpSerialOutputSettings.IpSerialTypeEnum.Serial
                                ' The numeric Address becomes a COM port name. For example, 3
                                ' gives "COM3", and a missing value gives "COM1".
                                serialSettings.Settings.ComPort = "COM" & Val(regKey0.GetValue("Address", 1))
                                serialSettings.Settings.Handshaking = CType(Val(regKey0.GetValue("Handshaking", 0)), IpSerialOutputSettings.HandshakeTypeEnum)
                                serialSettings.Settings.UseSlowSend =
                                    Not (Val(regKey0.GetValue("UseSlowSend", 0)) = 0)

                                'Probably should be an array to support more than 1 value, but we'll keep it
                                'as a string to be consistent with other vxp settings
                                Dim settingParts As String() = Split(CType(regKey0.GetValue("Settings", "9600,0,8,1"), String), ",")
                                Dim baud As Integer
                                Dim serialParity As Parity
                                Dim dataBits As Integer
                                Dim serialStopBits As StopBits

                                ' Each part is only read when the comma-separated value has that
                                ' many entries. Missing parts leave 0 or the enum's default.
                                If settingParts.GetUpperBound(0) >= 0 Then
                                    baud = CType(Val(settingParts(0)), Integer)
                                End If
                                If settingParts.GetUpperBound(0) >= 1 Then
                                    ' Any parity number above 0 becomes Even, and 0 becomes None.
                                    serialParity = If(Val(settingParts(1)) > 0, Parity.Even, Parity.None)
                                End If
                                If settingParts.GetUpperBound(0) >= 2 Then
                                    dataBits = CType(Val(settingParts(2)), Integer)
                                End If
                                If settingParts.GetUpperBound(0) >= 3 Then
                                    ' Stop bit values other than 0, 1, 1.5 and 2 leave the
                                    ' default.
                                    Select Case Val(settingParts(3))
                                        Case 0 : serialStopBits = StopBits.None
                                        Case 1 : serialStopBits = StopBits.One
                                        Case 1.5 : serialStopBits = StopBits.OnePointFive
                                        Case 2 : serialStopBits = StopBits.Two
                                    End Select
                                End If
                                ' The parts are rewritten in the order baud, data bits, parity,
                                ' stop bits, using enum numbers. For example, the default
                                ' "9600,0,8,1" becomes "9600,8,0,1", since Parity.None is 0 and
                                ' StopBits.One is 1.
                                serialSettings.Settings.SerialSettings = String.Format("{0},{1},{2},{3}", baud, dataBits,
                                                                                        Int(serialParity), Int(serialStopBits))
                            Case IpSerialOutputSettings.IpSerialTypeEnum.Tcp, IpSerialOutputSettings.IpSerialTypeEnum.Udp
                                Dim netAddresses As String() = Split(CType(regKey0.GetValue("Address", ""), String), ":")
                                ' The address is only taken when it splits into exactly two parts.
                                ' For example, "host:4000" gives host and port 4000. Anything else
                                ' leaves both unset.
                                If netAddresses.GetUpperBound(0) = 1 Then
                                    serialSettings.Settings.NetworkAddress = netAddresses(0)
                                    serialSettings.Settings.NetworkPort = CType(netAddresses(1), Integer)
                                End If
                        End Select

                        Dim altStrings = regKey0.GetValue("AlternateStrings", "").ToString()
                        altStrings = altStrings.Replace("{0D}", "%0D").Replace("{0A}", "%0A")
                        ' Uses the same marker rewrite and "|" split as the DAB case.
                        serialSettings.Settings.AlternateStrings = Split(altStrings, "|").ToList()
                        serialSettings.Settings.MaxChars = CType(Val(regKey0.GetValue("MaxNumberChars", 0)), Integer)
                        serialSettings.Settings.UseMaxChars = serialSettings.Settings.MaxChars > 0

                        ' Both travel formats get the same "{0D}"/"{0A}" to "%0D"/"%0A" rewrite.
                        serialSettings.Settings.TravelActivateFormat =
                            regKey0.GetValue("TravelActivateFormat", "").Replace("{0D}", "%0D").Replace("{0A}",
                                                                                                        "%0A")
                        serialSettings.Settings.TravelDeactivateFormat =
                            regKey0.GetValue("TravelDeactivateFormat", "").Replace("{0D}", "%0D").Replace("{0A}",
                                                                                                          "%0A")

                        outputSettings = serialSettings
                    ' File, Travel, ClockSync, Facebook and Twitter rows are skipped with no
                    ' message.
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.File, MyriadDatabaseCore6.OCP.OutputTypeEnum.Travel
                        Continue For
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.ClockSync
                        Continue For
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Facebook, MyriadDatabaseCore6.OCP.OutputTypeEnum.Twitter
                        Continue For
                    Case Else
                End Select

                ' Covers the Custom case and any type with no branch above.
                If outputSettings Is Nothing Then Continue For
                outputSettings.Settings.Name = legacyItem.Name
                ' SendEmptyStrings defaults to off.
                outputSettings.Settings.UpdateWhenEmpty =
                    Not (Val(regKey0.GetValue("SendEmptyStrings", 0)) = 0)
                outputSettings.Settings.AppendText =
                    CType(regKey0.GetValue("AppendCharsFormat", "").Replace("{0D}", "%0D").Replace("{0A}", "%0A"), String)
                ' A built-in template is used when none is stored, and it then gets the same
                ' marker rewrite.
                outputSettings.Settings.SimpleTextFormat =
                    CType(regKey0.GetValue("SimpleTextFormat",
                    "[(<OCP_NOW_ITEMTYPE>=Song)<OCP_NOW_ITEMTITLE> by <OCP_NOW_ARTISTNAMES>...<OCP_NOW_NOTES>][(<OCP_NOW_ITEMTYPE>!=Song)<OCP_NOW_ITEMTITLE>]") _
                    .Replace("{0D}", "%0D").Replace("{0A}", "%0A"), String)
                ' Builds "MACHINE.TypeDesc.RegKeyName" from the upper-cased computer name. For
                ' example, "PC1.HTTP.Output1" records where the output came from.
                outputSettings.Settings.SEImportedFrom = $"{My.Computer.Name.ToUpper}.{legacyItem.TypeDesc}.{legacyItem.RegKeyName}"

                ' When the type case set no base type, the row's base type and reference are
                ' copied in. For example, a custom-derived HTTP row ends up with Custom and its
                ' ini file name in place of "HTTP".
                If outputSettings.Settings.BaseOutputType = MyriadDatabaseCore6.OCP.OutputTypeEnum.None Then
                    outputSettings.Settings.BaseOutputType = legacyItem.BaseOutputType
                    outputSettings.Settings.OutputTypeReference = legacyItem.OutputTypeReference
                End If


                ' The station is attached before the check and the write, and the write takes its
                ' StationId from here.
                outputSettings.Station = Me.OCPStation

                Try
                    ' A refusal is reported and ends the whole import. Rows after this one are not
                    ' processed, and DialogResult stays unset, so the window remains open.
                    Me.OCPStation.AssertCanAddOutput(outputSettings)
                Catch ex As Exception
                    DebugCode.ReportError("", ex, False)
                    Exit Sub
                End Try

                Try
                    Await My.Application.MyriadDatabase.OcpStorage.WriteOutputSettingsAsync(outputSettings.Station.StationId, outputSettings.OutputType, outputSettings.Settings, Nothing)
                    ' The output's Reference is copied from Settings.DBReference once the write
                    ' has completed.
                    outputSettings.Reference = outputSettings.Settings.DBReference
                    ' Adding to the station is queued on a thread-pool task, and the loop does not
                    ' wait for it.
                    Task.Run(Sub() Me.OCPStation.AddOutput(outputSettings))
                Catch ex As Exception
                    ' A save failure is reported, and the loop carries on with the next ticked
                    ' row.
                    DebugCode.ReportError(MyriadDatabaseCore6.My.Resources.OCPResources.SavingTheLegacyOutputErrorText, ex, False)
                End Try
            End Using
        Next

        ' Closes the window with a success result after every ticked row has been handled or
        ' skipped.
        Me.DialogResult = True
    End Sub
End Class
