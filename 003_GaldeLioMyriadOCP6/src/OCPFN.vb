Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs

''' <summary>Reading OCP stations and outputs from the database.</summary>
Partial Public Module OCPFN

    ''' <summary>
    ''' The station with its OCP settings (new ones named after the station when none are stored)
    ''' and the outputs its licence allows; Nothing when the database has no such station. Pro mode
    ''' needs the station's enabler code to grant it and is off when standard mode is forced.
    ''' </summary>
    Public Async Function ReadOcpStationAsync(database As MyriadDatabase, stationId As Integer, forceStandardMode As Boolean, silentMode As Boolean) As Task(Of OCPStation)
        Dim info = Await database.ReadStationInfoAsync(stationId, silentMode)
        If info Is Nothing Then Return Nothing
        Dim settings = If(Await database.OcpStorage.ReadStationSettingsAsync(stationId), New OCPStationSettings With {.StationReference = info.StationName})
        Dim enablerCode = Await database.ReadStationEnablerCodeAsync(stationId, silentMode, False, True)
        Dim station As New OCPStation(stationId, settings, Not forceStandardMode AndAlso enablerCode IsNot Nothing AndAlso enablerCode.OcpPro)
        For Each outputInfo In (Await database.OcpStorage.ReadOutputInfosAsync(stationId)).Result
            Dim output As OcpOutputBase = Nothing
            Try
                output = Await ReadOutputAsync(outputInfo.Reference, database)
                If output Is Nothing Then Continue For
                ' An output the station's licence refuses (as adding one would be) is only logged below and not started.
                station.AssertCanAddOutput(output)
                station.AddOutput(output)
            Catch ex As Exception
                DebugCode.ReportError($"Reading output {outputInfo.Reference} of station {stationId}", ex, silentMode, output IsNot Nothing)
            End Try
        Next
        Return station
    End Function

    ''' <summary>True when the station's enabler code allows OCP: Add Station and the start of the profile's stations ask this.</summary>
    Public Async Function StationAllowsOcpAsync(database As MyriadDatabase, stationId As Integer, silentMode As Boolean) As Task(Of Boolean)
        Dim enablerCode = Await database.ReadStationEnablerCodeAsync(stationId, silentMode, False, True)
        Return enablerCode IsNot Nothing AndAlso enablerCode.Ocp
    End Function

    ''' <summary>The output stored under the reference, or Nothing when there is none.</summary>
    Public Async Function ReadOutputAsync(reference As Integer, database As MyriadDatabase) As Task(Of OcpOutputBase)
        Dim settings = Await database.OcpStorage.ReadOutputSettingsAsync(reference)
        Dim output = OcpOutputBase.CreateFromSettings(settings)
        If output IsNot Nothing Then output.Reference = reference
        Return output
    End Function

End Module
