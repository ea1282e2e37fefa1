' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output type entry (Myriad database library):
' an output type the add output window offers, premade or a custom (.ini) output.
Namespace OCP.Outputs

  Public Class OutputTypeInfo

    Public Enum TypeInfoEnum
      PremadeOutput
      VBControl
    End Enum

    Public Property Type As OutputTypeEnum
    Public Property TypeInfoType As TypeInfoEnum
    Public Property Text As String = ""
    Public Property IniFilename As String = ""
    Public Property IsAvailable As Boolean
    ''' <summary>The image shown for the type (the window sets it).</summary>
    Public Property Icon As Object

  End Class

End Namespace
