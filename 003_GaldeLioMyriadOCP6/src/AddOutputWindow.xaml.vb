' A dialog for choosing an output to add to an OCP station, either by picking an entry from a list
' or by importing an XML output settings file. On load it fetches the output types for the
' station's mode and its existing outputs, gives icons to entries that lack one, and fills the
' lists the view uses. OK, a double-click and a successful import each pass the station's
' AssertCanAddOutput check before DialogResult is set to True. The choice is left in OutputType or
' ImportSettingsFile. Each property setter raises PropertyChanged through NotifyPropertyChanged
' when its value changes.
Imports System.ComponentModel
Imports System.Windows
Imports GaldeLio.Common6.UI
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6.Outputs
Imports Microsoft.Win32

Public Class AddOutputWindow
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' The setters pass their own names as string literals, so renaming a property means updating
    ''' its string here too.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region " Constructor "

    ''' <summary>
    ''' InitializeComponent must run first so that named controls such as OkButton exist before any
    ''' setter touches them. The station is needed later for loading the list and for every add
    ''' check.
    ''' </summary>
    Public Sub New(station As OCP.OCPStation)
        InitializeComponent()

        Me.Station = station
    End Sub

#End Region

#Region " Properties "

    Private _Station As OCP.OCPStation
    Public Property Station() As OCP.OCPStation
        Get
            Return _Station
        End Get
        Set
            ' A Nothing field always takes the new value and raises the event, even when the new
            ' value is also Nothing.
            If _Station Is Nothing OrElse Not _Station.Equals(Value) Then
                _Station = Value
                NotifyPropertyChanged("Station")
            End If
        End Set
    End Property

    Private _OutputType As MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo
    Public Property OutputType() As MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo
        Get
            Return _OutputType
        End Get
        Set(value As MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
            If _OutputType Is Nothing OrElse Not _OutputType.Equals(value) Then
                _OutputType = value
                NotifyPropertyChanged("OutputType")

                ' OK stays enabled only while a type is set, so assigning Nothing, for example
                ' from an empty list on load, disables it.
                OkButton.IsEnabled = _OutputType IsNot Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list so that turning on OnlyShowAllowedOutputs before loading yields an
    ''' empty filter result instead of failing.
    ''' </summary>
    Private _OutputTypeInfos As New List(Of MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
    Public Property OutputTypeInfos() As List(Of MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
        Get
            Return _OutputTypeInfos
        End Get
        Set
            ' List.Equals compares references, so assigning the same list instance raises nothing;
            ' only a different list notifies.
            If _OutputTypeInfos Is Nothing OrElse Not _OutputTypeInfos.Equals(Value) Then
                _OutputTypeInfos = Value
                NotifyPropertyChanged("OutputTypeInfos")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until loading finishes or OnlyShowAllowedOutputs changes.
    ''' </summary>
    Private _AllowedOutputTypeInfos As List(Of MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
    Public Property AllowedOutputTypeInfos As List(Of MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
        Get
            Return _AllowedOutputTypeInfos
        End Get
        Set(value As List(Of MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo))
            If _AllowedOutputTypeInfos Is Nothing OrElse Not _AllowedOutputTypeInfos.Equals(value) Then
                _AllowedOutputTypeInfos = value
                NotifyPropertyChanged("AllowedOutputTypeInfos")
            End If
        End Set
    End Property

    Private _OnlyShowAllowedOutputs As Boolean
    Public Property OnlyShowAllowedOutputs As Boolean
        Get
            Return _OnlyShowAllowedOutputs
        End Get
        Set(value As Boolean)
            ' Only a real toggle does anything; setting False at start is ignored because the
            ' field already defaults to False.
            If Not _OnlyShowAllowedOutputs.Equals(value) Then
                _OnlyShowAllowedOutputs = value
                NotifyPropertyChanged("OnlyShowAllowedOutputs")

                ' Both branches build a new list, so the assignment always notifies. For example,
                ' with five types of which two are unavailable, turning the filter on leaves three
                ' and turning it off restores all five.
                If _OnlyShowAllowedOutputs Then
                    AllowedOutputTypeInfos = OutputTypeInfos.Where(Function(o) o.IsAvailable).ToList
                Else
                    AllowedOutputTypeInfos = OutputTypeInfos.ToList()
                End If
            End If
        End Set
    End Property

    Private _ImportSettingsFile As String
    Public Property ImportSettingsFile() As String
        Get
            Return _ImportSettingsFile
        End Get
        Set(value As String)
            If _ImportSettingsFile Is Nothing OrElse Not _ImportSettingsFile.Equals(value) Then
                _ImportSettingsFile = value
                NotifyPropertyChanged("ImportSettingsFile")
            End If
        End Set
    End Property

#End Region

#Region " Event Handling "

    Private Sub ImportSettingsButton_Click(sender As Object, e As RoutedEventArgs) Handles ImportSettingsButton.Click
        ' FileName is prefilled with the wildcard, so the dialog's name box opens showing *.xml.
        Dim dialogue = New OpenFileDialog With {
                .Title = MyriadDatabaseCore6.My.Resources.OCPResources.SelectSettingsFileText,
                .Filter = "Myriad OCP output settings files (*.xml)|*.xml|All files (*.*)|*.*",
                .FileName = "*.xml"
            }

        Dim result = dialogue.ShowDialog()

        ' ShowDialog returns a nullable Boolean, and both Nothing and False mean the user
        ' cancelled, so nothing happens.
        If result IsNot Nothing AndAlso CBool(result) Then
            Try
                Dim doc = XDocument.Load(dialogue.FileName)
                ' The root element must be named exactly galdeLio.Ocp5; any other root is reported
                ' as a malformed file.
                Dim settingsEl = doc.Element("galdeLio.Ocp5")
                If settingsEl Is Nothing Then Throw New InvalidOperationException(MyriadDatabaseCore6.My.Resources.OCPResources.TheSettingsFileIsMalformedText)

                Dim outputSettingsEl = settingsEl.Element("outputSettings")

                Dim type = XmlFn.ReadSettingFromXml(Of MyriadDatabaseCore6.OCP.OutputTypeEnum)(outputSettingsEl, "type", Nothing)
                ' A missing baseOutputType falls back to None, and a missing outputTypeReference
                ' falls back to an empty string.
                Dim baseOutputType = XmlFn.ReadSettingFromXml(Of MyriadDatabaseCore6.OCP.OutputTypeEnum)(outputSettingsEl, "baseOutputType", MyriadDatabaseCore6.OCP.OutputTypeEnum.None)
                Dim outputTypeReference = XmlFn.ReadSettingFromXml(outputSettingsEl, "outputTypeReference", "")

                Dim item As OcpOutputBase

                ' Only these six types can be imported. Any other type, such as PSD or
                ' BroadcastDotRadio, clears ImportSettingsFile and throws, and the Catch block
                ' reports it.
                Select Case type
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Http
                        ImportSettingsFile = dialogue.FileName
                        item = New HttpOutput()
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.IpSerial
                        ImportSettingsFile = dialogue.FileName
                        item = New IpSerialOutput()
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Dab
                        ImportSettingsFile = dialogue.FileName
                        item = New DABOutput()
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.DABify
                        ImportSettingsFile = dialogue.FileName
                        item = New DABifyOutput()
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.ArqivaDab
                        ImportSettingsFile = dialogue.FileName
                        item = New ArqivaDABOutput()
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.FileFtp
                        ImportSettingsFile = dialogue.FileName
                        item = New FileFtpOutput()
                    Case Else
                        ImportSettingsFile = ""
                        Throw New InvalidOperationException(MyriadDatabaseCore6.My.Resources.OCPResources.OutputTypeNotSupportedText)
                End Select

                ' Only the base type and reference from the file go onto the new item, which
                ' exists so the station can judge whether it may be added.
                item.Settings.BaseOutputType = baseOutputType
                item.Settings.OutputTypeReference = outputTypeReference

                ' When the station refuses the item it throws, and the Catch block reports the
                ' error with the file name while the window stays open.
                _Station.AssertCanAddOutput(item)
                DialogResult = True
            Catch ex As Exception
                ReportError(String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.LoadingTheOutputSettingsFileErrorText, dialogue.FileName), ex, False, False)
            End Try
        End If
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        If OutputCanBeAdded() Then
            DialogResult = True
        End If
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        DialogResult = False
    End Sub

    ''' <summary>
    ''' Only a left-button double-click on an item that passes the checks closes the dialog. Handled
    ''' stops the event from routing further.
    ''' </summary>
    Private Sub ItemMouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        If e.LeftButton = Input.MouseButtonState.Pressed AndAlso OutputCanBeAdded() Then
            DialogResult = True
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' The checks run in order: a selection exists, it is an OutputTypeInfo, it is licensed, and
    ''' the station accepts it. The first failure returns False, with a message shown for the
    ''' licence and station cases.
    ''' </summary>
    Private Function OutputCanBeAdded() As Boolean
        If OutputsListbox.SelectedItem Is Nothing Then Return False

        Dim outputTypeInfo = TryCast(OutputsListbox.SelectedItem, MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo)
        If outputTypeInfo Is Nothing Then Return False

        If Not outputTypeInfo.IsAvailable Then
            HelperWpf.TopMostMessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.OutputNotSupportedWithStandardLicenseText, outputTypeInfo.Text, vbLf), GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End If

        Try
            ' Premade outputs pass None as the base type, while other outputs pass their own type
            ' as both type and base. The last argument is the ini file name without folder or
            ' extension, so Presets\Foo.ini becomes Foo.
            _Station.AssertCanAddOutput(
                    outputTypeInfo.Type,
                    If(outputTypeInfo.TypeInfoType = MyriadDatabaseCore6.OCP.Outputs.OutputTypeInfo.TypeInfoEnum.PremadeOutput,
                       MyriadDatabaseCore6.OCP.OutputTypeEnum.None,
                       outputTypeInfo.Type),
                    IO.Path.GetFileNameWithoutExtension(outputTypeInfo.IniFilename))
        Catch ex As Exception
            ReportError("", ex, False, False)
            Return False
        End Try

        Return True
    End Function

#End Region

    ''' <summary>
    ''' The window handle exists only from this point on, so the dark-theme background hook is
    ''' attached here rather than in the constructor.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    ''' <summary>
    ''' This is Async Sub because it is an event handler. Setting Language from the current culture
    ''' makes WPF bindings format values with the user's culture instead of the default en-US.
    ''' </summary>
    Private Async Sub AddOutputWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        HelperWpf.RemoveWindowControlBoxes(Me)

        Await ListOutputTypesAsync()

        ' The first entry is preselected, which enables OK. An empty list gives Nothing, which
        ' keeps OK disabled.
        OutputType = OutputTypeInfos.FirstOrDefault
    End Sub

    Private Async Function ListOutputTypesAsync() As Task
        ' The available types depend on whether the station is in pro mode and on a summary of the
        ' outputs it already has.
        OutputTypeInfos = Await MyriadDatabaseCore6.OCP.OcpShared.GetOutputTypesAsync(_Station.IsProMode, _Station.GetOutputsSummary())

        For Each item In OutputTypeInfos
            ' Only entries without an icon get one. Crispin, PSD and unlisted types keep none.
            ' FindResource throws if a key is missing from the window's resources.
            If item.Icon Is Nothing Then
                Select Case item.Type
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Crispin
                        'nothing to set here
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.PSD
                        'nothing to set here
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Http
                        item.Icon = FindResource("HttpIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.IpSerial
                        item.Icon = FindResource("IpSerialIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.Dab
                        item.Icon = FindResource("DABIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.DABify
                        item.Icon = FindResource("DABifyIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.ArqivaDab
                        item.Icon = FindResource("ArqivaDABIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.BroadcastDotRadio
                        item.Icon = FindResource("BroadcastDotRadioIcon")
                    Case MyriadDatabaseCore6.OCP.OutputTypeEnum.FileFtp
                        item.Icon = FindResource("FileFtpIcon")
                End Select
            End If
        Next item

        OutputTypeInfos = OutputTypeInfos
        ' The allowed list starts as the same unfiltered instance, whatever OnlyShowAllowedOutputs
        ' holds. Toggling the filter later replaces it with a new list.
        AllowedOutputTypeInfos = OutputTypeInfos
    End Function

End Class
