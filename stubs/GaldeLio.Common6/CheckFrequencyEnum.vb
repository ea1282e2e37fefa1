' Stand-in for GaldeLio.Common6.Updates' check frequency (the GaldeLio library can't be had).
Namespace Updates
  Public Enum CheckFrequencyEnum
    Never
    OnStartResultsImmediately
    Daily
  End Enum
End Namespace
