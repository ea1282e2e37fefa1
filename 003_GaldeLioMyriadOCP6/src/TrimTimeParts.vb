' When formatting trimmed strings, these flags control which parts of the string to generate
<Flags>
Public Enum TrimTimeParts

    ' Smallest part
    Milliseconds = 16 ' 0x00000010 '(16)

    ' If we aren't showing milliseconds, show hours sec - striping off & rounding to Hundredths only

    ' hundredths  - smallest part of output
    Hundredths = 1 '0x00000001 '(1)

    ' Seconds -  .C or SS.CC or .CC
    Secs = 2 '0x00000002 '(2)

    ' Seconds & Minutes, MM.CC or M.CC if whole part is zero, or  SS.. 
    Mins = 4 ' 0x00000004 '(4)

    ' Hours , HH.CC or H.CC if H = 0, or MM.CC or M.CC if whole part is zero, or  SS..
    Hours = 8 ' 0x00000008 '(8)

    ' Seconds & Minutes shortcuts
    MinsSecs = TrimTimeParts.Mins Or TrimTimeParts.Secs  ' 0x00006 '(6)
    ''' <summary>
    ''' Combined value is 4+2+1 = 7.
    ''' </summary>
    MinsSecsHundredths = TrimTimeParts.MinsSecs Or TrimTimeParts.Hundredths  ' 0x00007 '(7)


    ' Hours & Minutes shortcuts
    HoursMins = TrimTimeParts.Hours Or TrimTimeParts.Mins ' 0xc '(12)

    ' Hours, Mins & secs
    HoursMinsSecs = TrimTimeParts.HoursMins Or TrimTimeParts.Secs  ' 0xe '(14)
    ''' <summary>
    ''' All four low part bits are set: 1+2+4+8 = 15.
    ''' </summary>
    HoursMinsSecsHundredths = TrimTimeParts.HoursMinsSecs Or TrimTimeParts.Hundredths ' 0xF (15)
    ''' <summary>
    ''' Milliseconds replaces Hundredths here: 2+4+8+16 = 30, leaving the Hundredths bit clear.
    ''' </summary>
    HoursMinsSecsMilliseconds = TrimTimeParts.HoursMinsSecs Or TrimTimeParts.Milliseconds ' 0x1E '(30)

    ' Mask to ensure leading "00:"s are output at the start of formatted string
    LeadingZeroes = &H1000 ' 0x00001000 '(4096)

    ' Use with TrimTimeParts.... e.g.
    ' TrimTimeParts.HoursMinsSecs Or TrimTimeParts.LeadingZeroes

    ' To simplify code and avoid need to write TrimTimeParts of or Leadingzeros, below are a list
    ' of shortcuts of the most usual intended ideals
    ' ..but if you combine part names not otherwise listed, you'll need to explicitly OR LeadingZeroes.

    LHundredths = TrimTimeParts.LeadingZeroes Or TrimTimeParts.Hundredths
    ''' <summary>
    ''' Each L shortcut adds LeadingZeroes (4096) to a part combination, e.g. LSecs = 4096+2 =
    ''' 4098.
    ''' </summary>
    LSecs = TrimTimeParts.LeadingZeroes Or TrimTimeParts.Secs
    LMinsSecs = TrimTimeParts.LeadingZeroes Or TrimTimeParts.MinsSecs
    LMinsSecsHundredths = TrimTimeParts.LeadingZeroes Or TrimTimeParts.MinsSecsHundredths
    LHoursMins = TrimTimeParts.LeadingZeroes Or TrimTimeParts.HoursMins
    ''' <summary>
    ''' Equals 4096+14 = 4110, with neither the Hundredths nor the Milliseconds bit.
    ''' </summary>
    LHoursMinsSecs = TrimTimeParts.LeadingZeroes Or TrimTimeParts.HoursMinsSecs
    LHoursMinsSecsHundredths = TrimTimeParts.LeadingZeroes Or TrimTimeParts.HoursMinsSecsHundredths
    ''' <summary>
    ''' LeadingZeroes sits well above every part bit, so combining never overlaps: 4096+30 =
    ''' 4126.
    ''' </summary>
    LHoursMinsSecsMilliseconds = TrimTimeParts.LeadingZeroes Or TrimTimeParts.HoursMinsSecsMilliseconds

End Enum
