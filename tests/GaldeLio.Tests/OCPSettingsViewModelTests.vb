Imports System.IO
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadOCP6
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs
Imports Xunit

''' <summary>
''' Checks that output settings view models allow full editing only within limits set by the station
''' the output was added to, and that CustomOutputFactory turns an ini file into the output type it
''' names. On a station created with False as the third argument, only the first HTTP output is
''' fully editable. A DABify or Arqiva output added there is not. The ini test writes a temp file,
''' reads it back through the factory and deletes it in Finally even when an assert fails.
''' </summary>
Public Class OCPSettingsViewModelTests

  <Fact>
  Public Sub OutputViewModels_StandardMode_LimitsFullEditingToAllowedOutputs()
    Dim station As New OCPStation(1, New OCPStationSettings, False)
    Dim first As New HttpOutput
    station.AddOutput(first)
    ' Being the station's first HTTP output, this one is fully editable, while the second one
    ' added below is not.
    Assert.True(New HttpOutputSettingsViewModel(first).IsFullyEditable)

    Dim second As New HttpOutput
    station.AddOutput(second)
    Assert.False(New HttpOutputSettingsViewModel(second).IsFullyEditable)

    Dim dabify As New DABifyOutput
    station.AddOutput(dabify)
    Assert.False(New DABifyOutputSettingsViewModel(dabify).IsFullyEditable)

    Dim arqiva As New ArqivaDABOutput
    station.AddOutput(arqiva)
    Assert.False(New ArqivaDABOutputSettingsViewModel(arqiva).IsFullyEditable)
    Dim proArqiva As New ArqivaDABOutput
    ' A separate station created with True adopts proArqiva and is not kept, so the third
    ' constructor argument alone decides whether Arqiva outputs are fully editable.
    Call New OCPStation(2, New OCPStationSettings, True).AddOutput(proArqiva)
    Assert.True(New ArqivaDABOutputSettingsViewModel(proArqiva).IsFullyEditable)
  End Sub

  <Fact>
  Public Sub CustomOutputFactory_BuildsTheOutputTheIniNames()
    Dim file = Path.GetTempFileName()
    Try
      IO.File.WriteAllText(file, "[General]" & vbLf & "Name=Studio sign" & vbLf & "Type=IpSerial" & vbLf & "[Settings]" & vbLf & "Mode=2" & vbLf & "NetworkAddress=127.0.0.1" & vbLf & "NetworkPort=5000" & vbLf & "Format=<OCP_NOW_ITEMTITLE>")
      Dim output = Assert.IsType(Of IpSerialOutput)(CustomOutputFactory.CreateFromFile(file, True))
      Assert.Equal(IpSerialOutputSettings.IpSerialTypeEnum.Udp, output.Settings.Mode)
      Assert.Equal("UDP 127.0.0.1:5000", output.DestinationText)
      Assert.Equal("Studio sign", output.Settings.Name)
      Assert.Equal("<OCP_NOW_ITEMTITLE>", output.Settings.SimpleTextFormat)

      IO.File.WriteAllText(file, "[General]" & vbLf & "Type=Event")
      ' An ini whose Type the factory does not build yields Nothing rather than an exception.
      Assert.Null(CustomOutputFactory.CreateFromFile(file, True))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

End Class
