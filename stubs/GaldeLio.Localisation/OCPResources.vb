' Stand-in for GaldeLio.Localisation (the suite's translated strings): the English strings OCP shows.
Partial Public Class OCPResources
  Public Shared ReadOnly Property CurrentOnAir As String = "Now"
  Public Shared ReadOnly Property UpNext As String = "Up next"
  Public Shared ReadOnly Property Show As String = "Show"
  Public Shared ReadOnly Property ProgrammeInfo As String = "Programme information"
  Public Shared ReadOnly Property SendUpdate As String = "Send update"
  Public Shared ReadOnly Property StationArtistInformation As String = "Artist"
  Public Shared ReadOnly Property StationTitleInformation As String = "Title"
End Class

Partial Public Class Resources
  Public Shared ReadOnly Property Artist As String = "Artist"
  Public Shared ReadOnly Property Title As String = "Title"
  Public Shared ReadOnly Property MediaLibraryFile As String = "Media library file"
End Class
