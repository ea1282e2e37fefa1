''' <summary>
''' Bit flags for time parts, where each combined member is the bitwise OR of single parts, and
''' L-prefixed members also add the LeadingZeroes bit, 4096.
''' </summary>
<Flags()>
Public Enum TrimTimeParts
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

    LeadingZeroes = 4096

    LHundredths = 4097
    LSecs = 4098
    LMinsSecs = 4102
    LMinsSecsHundredths = 4103
    LHoursMins = 4108
    LHoursMinsSecs = 4110
    LHoursMinsSecsHundredths = 4111
    ''' <summary>
    ''' 4126 is 4096 plus 16 for Milliseconds, 8 for Hours, 4 for Mins and 2 for Secs, so the
    ''' Hundredths bit is not set.
    ''' </summary>
    LHoursMinsSecsMilliseconds = 4126
End Enum
