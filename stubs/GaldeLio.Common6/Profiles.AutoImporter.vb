' Stand-in for GaldeLio.Common6's profiles: the members the AutoImporter calls.
Partial Public Class Profiles

  ''' <summary>Multi-profile mode is a per-user registry choice (DWORD MultiProfilesEnabled = 1).</summary>
  Public Shared Function IsMultiProfilesEnabled() As Boolean
    Return CalriDex.ReadDWord(CalriDex.HiveConstants.HKEY_CURRENT_USER, "Software\GaldeLio\Myriad 6", "MultiProfilesEnabled", 0) = 1
  End Function

End Class
