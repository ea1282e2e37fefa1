' Bit flags for time parts, where each combined member is the sum of its parts, e.g. HoursMinsSecs
' = 8+4+2 = 14.
Namespace MyriadPlayoutBackup6
<Flags>
Public Enum TrimTimeParts As Integer
  Milliseconds = 16
  Hundredths = 1
  Secs = 2
  Mins = 4
  Hours = 8
  MinsSecs = 6
  MinsSecsHundredths = 7
  HoursMins = 12
  HoursMinsSecs = 14
  HoursMinsSecsHundredths = 15
  HoursMinsSecsMilliseconds = 30
  ''' <summary>
  ''' Each L member adds this bit to its combination, e.g. LMinsSecs = 4096+6 = 4102.
  ''' </summary>
  LeadingZeroes = 4096
  LHundredths = 4097
  LSecs = 4098
  LMinsSecs = 4102
  LMinsSecsHundredths = 4103
  LHoursMins = 4108
  LHoursMinsSecs = 4110
  LHoursMinsSecsHundredths = 4111
  LHoursMinsSecsMilliseconds = 4126
End Enum

End Namespace
