Imports System.IO
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs
Imports Xunit

Public Class OCPSettingsViewModelTests

  <Fact>
  Public Sub OutputViewModels_StandardMode_LimitsFullEditingToAllowedOutputs()
    Dim station As New OCPStation(1, New OCPStationSettings, False)
    Dim first As New HttpOutput
    station.AddOutput(first)
    Assert.True(New HttpOutputSettingsViewModel(first).IsFullyEditable)

    Dim second As New HttpOutput
    station.AddOutput(second)
    Assert.False(New HttpOutputSettingsViewModel(second).IsFullyEditable)

    Dim dabify As New DABifyOutput
    station.AddOutput(dabify)
    Assert.False(New DABifyOutputSettingsViewModel(dabify).IsFullyEditable)
  End Sub

  <Fact>
  Public Async Function AddOutputTypes_StandardModeOffersOnlyTheOutputsTheLicenceAllows() As Task
    Dim station As New OCPStation(1, New OCPStationSettings, False)
    station.AddOutput(New HttpOutput)

    Dim types = Await OcpShared.GetOutputTypesAsync(station.IsProMode, station.GetOutputsSummary)

    Assert.Equal({OutputTypeEnum.IpSerial, OutputTypeEnum.FileFtp, OutputTypeEnum.GaldeLio}, types.Where(Function(t) t.IsAvailable).Select(Function(t) t.Type).ToArray)
    Assert.Contains(types, Function(t) t.Type = OutputTypeEnum.Dab AndAlso Not t.IsAvailable)
  End Function

  <Fact>
  Public Sub CustomOutputFactory_BuildsTheOutputTheIniNames()
    Dim file = Path.GetTempFileName()
    Try
      IO.File.WriteAllText(file, "[General]" & vbLf & "Name=Studio sign" & vbLf & "Type=IpSerial" & vbLf & "[Settings]" & vbLf & "Mode=2" & vbLf & "NetworkAddress=10.0.0.9" & vbLf & "NetworkPort=5000" & vbLf & "Format=<OCP_NOW_ITEMTITLE>")
      Dim output = Assert.IsType(Of IpSerialOutput)(CustomOutputFactory.CreateFromFile(file, True))
      Assert.Equal(IpSerialOutputSettings.IpSerialTypeEnum.Udp, output.Settings.Mode)
      Assert.Equal("UDP 10.0.0.9:5000", output.DestinationText)
      Assert.Equal("Studio sign", output.Settings.Name)
      Assert.Equal("<OCP_NOW_ITEMTITLE>", output.Settings.SimpleTextFormat)

      IO.File.WriteAllText(file, "[General]" & vbLf & "Type=Event")
      Assert.Null(CustomOutputFactory.CreateFromFile(file, True))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub StationSettingsViewModel_PeriodPropertiesReachTheirSettings()
    Dim station As New OCPStation(1, New OCPStationSettings, False)
    Dim changed As New List(Of String)
    Dim vm As New OCPStationSettingsViewModel(station)
    AddHandler vm.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)

    vm.UpdateDabOutputsPeriod = 11
    vm.UpdateFileOutputsPeriod = 12
    vm.UpdateEncoderOutputsPeriod = 13
    vm.UpdateHttpOutputsPeriod = 14
    vm.UpdateSerialOutputsPeriod = 15

    Dim s = station.Settings
    Assert.Equal({11, 12, 13, 14, 15}, {s.UpdateDabOutputsPeriod, s.UpdateFileOutputsPeriod, s.UpdateEncoderOutputsPeriod, s.UpdateHttpOutputsPeriod, s.UpdateSerialOutputsPeriod})
    Assert.Contains(NameOf(vm.UpdateDabOutputsPeriod), changed)
  End Sub

End Class
