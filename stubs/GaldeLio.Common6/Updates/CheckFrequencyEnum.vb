' Stand-in for GaldeLio.Common6's update check frequencies.
Namespace Updates

  Public Enum CheckFrequencyEnum
    Never
    OnStartup
    OnStartResultsImmediately
    Daily
    Weekly
  End Enum

End Namespace
