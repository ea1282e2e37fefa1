' Holds the settings of one OCP profile, kept as an XML file in the profile's Myriad6 local files
' directory. LoadProfileAsync picks that file, copying it over from the Myriad5 directory when
' needed. It reads the startup options and station ids, then resolves the ids into StationInfo
' objects through the application database. SaveProfile writes the startup and stations elements
' back into the same file. LoadProfileAsync must run first, because it sets the file name that
' SaveProfile needs. AzOcpSettings carries a station id list on top of AzureAppSettingsBase.
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.AzureMethods
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadOCP6.My.Resources
Imports System.ComponentModel
Imports System.IO
Imports System.Threading.Tasks

Public Class OcpSettings
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised only by the property setters, and only when the new value differs from the stored
    ''' one.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Replaced by LoadProfileAsync with the requested name, or with this same default when that
    ''' name is blank.
    ''' </summary>
    Public ProfileName As String = "Profile1"

    ''' <summary>
    ''' The list reference never changes; LoadProfileAsync clears and refills its contents, so
    ''' callers holding it see each reload.
    ''' </summary>
    Public ReadOnly StationIds As New List(Of Integer)

    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Shared ReadOnly SharedHkcuRegistryKey As String = "SOFTWARE\GaldeLio\Profiles\(Shared)\Myriad v5\OCP"

    ''' <summary>
    ''' Stays empty until LoadProfileAsync has created or found the profile directory, and
    ''' SaveProfile returns False while it is empty.
    ''' </summary>
    Private _SettingsFileName As String = ""

    Public Function GetSettingsFilename() As String
        Return _SettingsFileName
    End Function

    Private _Stations As New List(Of StationInfo)
    Public Property Stations() As List(Of StationInfo)
        Get
            Return _Stations
        End Get
        Set(value As List(Of StationInfo))
            _Stations = value
        End Set
    End Property


    ''' <summary>
    ''' Rereads the current file so that any other elements under the root survive the save, then
    ''' rebuilds only the startup and stations elements. If the file cannot be read, the error is
    ''' swallowed and a fresh sharedSettings root is written instead.
    ''' </summary>
    Public Function SaveProfile() As Boolean
        If _SettingsFileName = "" Then Return False

        DebugCode.EnterMethod()
        Dim myDoc As XDocument = Nothing
        If IO.File.Exists(_SettingsFileName) Then
            Try
                Using f As FileStream = IO.File.Open(_SettingsFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                    myDoc = XDocument.Load(f)
                End Using
            Catch ex As Exception
            End Try
        End If

        If myDoc Is Nothing Then
            'File didn't exist so create it now
            myDoc = New XDocument()
            myDoc.Add(<sharedSettings></sharedSettings>)
        End If

        Dim rootXElement As XElement = myDoc.Root

        Dim startupXElement As XElement = XmlFn.GetOrCreateElement(rootXElement, "startup")
        ' RemoveAll clears both the old children and the attributes, so saving repeatedly never
        ' duplicates entries.
        startupXElement.RemoveAll()
        startupXElement.Add(XmlFn.ToXElement(InitialDatabase, "initialDatabase"))
        startupXElement.Add(XmlFn.ToXElement(MinimiseToSystemTray, "minimiseToSystemTray"))

        Dim stationsXElement As XElement = XmlFn.GetOrCreateElement(rootXElement, "stations")
        stationsXElement.RemoveAll()

        ' The loaded StationIds are written with any added entries of _Stations, so an id that
        ' ReadStationsAsync skipped as disabled or unreadable stays in the saved file.
        For Each id In StationIds.Union(_Stations.Select(Function(s) s.StationId))
            ' Union also drops duplicates in order of first appearance: StationIds {3, 5} and
            ' Stations ids {5, 7} write 3, 5, 7.
            stationsXElement.Add(<station><stationId><%= id %></stationId></station>)
        Next

        Try
            ' Only the root element is saved, overwriting the whole file.
            Call rootXElement.Save(_SettingsFileName)
            Return True
        Catch ex As Exception
            DebugCode.ReportError(String.Format(GeneralResources.SavingSettingsToFilenameErrorText, _SettingsFileName), ex, My.Application.CmdLineSilent)
            DebugCode.ExitMethod("Failed")
            Return False
        End Try

    End Function

    Private _InitialDatabase As String = ""
    Public Property InitialDatabase() As String
        Get
            Return _InitialDatabase
        End Get
        Set(ByVal Value As String)
            ' The Nothing check keeps Equals from being called on a null field; a value equal to
            ' the current one raises no event.
            If (_InitialDatabase Is Nothing) OrElse Not _InitialDatabase.Equals(Value) Then
                _InitialDatabase = Value
                Me.NotifyPropertyChanged("InitialDatabase")
            End If
        End Set
    End Property

    Private _MinimiseToSystemTray As Boolean = True
    Public Property MinimiseToSystemTray As Boolean
        Get
            Return _MinimiseToSystemTray
        End Get
        Set(value As Boolean)
            If Not _MinimiseToSystemTray.Equals(value) Then
                _MinimiseToSystemTray = value
                Me.NotifyPropertyChanged("MinimiseToSystemTray")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the directory cannot be created, or when the file is missing or
    ''' unreadable. Otherwise it returns True, even when no station resolves.
    ''' </summary>
    Public Async Function LoadProfileAsync(profileName As String, silentMode As Boolean) As Task(Of Boolean)
        DebugCode.EnterMethod("ProfileName:" & profileName)
        If String.IsNullOrWhiteSpace(profileName) Then
            profileName = "Profile1"
        End If

        Me.ProfileName = profileName
        Dim destDir = GetMyriadLocalFilesDirectory(profileName, MyriadVersionEnum.Myriad6)

        Try
            If Not (IO.Directory.Exists(destDir)) Then
                DebugCode.Append("Creating " & destDir)
                IO.Directory.CreateDirectory(destDir)
            End If
        Catch ex As Exception
            DebugCode.ReportError(String.Format(GeneralResources.CreatingTheFileLocationValueErrorText, destDir), ex, silentMode)
            DebugCode.ExitMethod()
            Return False
        End Try

        _SettingsFileName = destDir & "\OcpSettings.xml"
        If Not (IO.File.Exists(_SettingsFileName)) Then
            ' A missing Myriad6 file is seeded from the Myriad5 profile's file. Copy errors are
            ' ignored, and the existence check below decides the outcome.
            Dim oldFilename As String = IO.Path.Combine(GetMyriadLocalFilesDirectory(profileName, MyriadVersionEnum.Myriad5), "OcpSettings.xml")
            If CheckFileExists(oldFilename) Then
                Try
                    IO.File.Copy(oldFilename, _SettingsFileName)
                Catch ex As Exception
                End Try
            End If
        End If
        If Not (IO.File.Exists(_SettingsFileName)) Then
            DebugCode.ExitMethod("no settings found")
            Return False
        End If

        Dim myDoc As XDocument
        Try
            Using fs As FileStream = IO.File.Open(_SettingsFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                myDoc = XDocument.Load(fs)
            End Using
        Catch ex As Exception
            DebugCode.ReportError(String.Format(GeneralResources.ReadingSettingsFromFilenameErrorText, Me._SettingsFileName), ex, silentMode)
            DebugCode.ExitMethod()
            Return False
        End Try
        If myDoc Is Nothing Then
            DebugCode.ExitMethod("no settings found")
            Return False
        End If

        ' Without a startup element the current InitialDatabase and MinimiseToSystemTray values
        ' are kept, not reset.
        Dim startupElem As XElement = myDoc.Root.Elements(XName.Get("startup")).FirstOrDefault
        If startupElem IsNot Nothing Then
            Me.InitialDatabase = XmlFn.ReadXmlValue(startupElem, "initialDatabase", "")
            Me.MinimiseToSystemTray = XmlFn.ReadXmlValue(startupElem, "minimiseToSystemTray", True)
        End If

        Dim stationIdsElem As XElement = myDoc.Root.Elements(XName.Get("stations")).FirstOrDefault
        ' Cleared before reading so that loading another profile does not mix ids; a missing
        ' stations element leaves the list empty.
        StationIds.Clear()
        If stationIdsElem IsNot Nothing Then
            For Each child In stationIdsElem.Elements("station")
                ' The -1 default together with the check below keeps out any entry that reads as
                ' negative, so only zero or higher ids are kept.
                Dim value = XmlFn.ReadSettingFromXml(child, "stationId", -1)
                If value > -1 Then
                    StationIds.Add(value)
                End If
            Next
        End If


        Await ReadStationsAsync(silentMode)
        Dim retVal As Boolean = True
        DebugCode.ExitMethod("result:" & retVal.ToString)
        Return retVal
    End Function

    ''' <summary>
    ''' Ids are resolved one at a time in StationIds order, so Stations keeps the file's order. With
    ''' no database open, Stations is left exactly as it was.
    ''' </summary>
    Public Async Function ReadStationsAsync(silentMode As Boolean) As Task
        If My.Application.MyriadDatabase IsNot Nothing Then
            _Stations.Clear()
            For Each id In StationIds
                Dim stationInfo As StationInfo = Await My.Application.MyriadDatabase.ReadStationInfoAsync(id, silentMode)
                ' Stations that are not found or not enabled are left out of Stations.
                If stationInfo IsNot Nothing AndAlso stationInfo.IsEnabled Then _Stations.Add(stationInfo)
            Next
        End If
    End Function

End Class

''' <summary>
''' Gives the Azure settings base a station id list; no code here links it to OcpSettings.
''' </summary>
Public Class AzOcpSettings
    Inherits AzureAppSettingsBase
    Public Property StationIDs() As List(Of Integer)
End Class
