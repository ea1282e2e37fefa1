''' <summary>The processing presets RESSettingsWindow offers.</summary>
Public Enum ProcessingPresetEnum
  StereoTool
End Enum
