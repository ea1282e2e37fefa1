Namespace My.Resources
  ''' <summary>The strongly typed texts of DatabaseResources.resx.</summary>
  Friend Class DatabaseResources
    Private Shared s_resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
      Get
        If s_resourceMan Is Nothing Then s_resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.My.Resources.DatabaseResources", GetType(DatabaseResources).Assembly)
        Return s_resourceMan
      End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property MediaStartIdGreaterThanMediaEndIdText() As String
      Get
        Return ResourceManager.GetString("MediaStartIdGreaterThanMediaEndIdText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ReadingLocalMediaEllipsisText() As String
      Get
        Return ResourceManager.GetString("ReadingLocalMediaEllipsisText", Culture)
      End Get
    End Property
  End Class
End Namespace
