' Stand-in for the database library's MediaBrowserStartingMode (media browser option).
Public Enum MediaBrowserStartingMode
  Launch
End Enum
