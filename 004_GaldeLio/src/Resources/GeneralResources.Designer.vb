Namespace My.Resources
  ''' <summary>The strongly typed texts of GeneralResources.resx.</summary>
  Friend Class GeneralResources
    Private Shared s_resourceMan As Global.System.Resources.ResourceManager

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
      Get
        If s_resourceMan Is Nothing Then s_resourceMan = New Global.System.Resources.ResourceManager("GaldeLio.My.Resources.GeneralResources", GetType(GeneralResources).Assembly)
        Return s_resourceMan
      End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ConnectingToValueErrorText() As String
      Get
        Return ResourceManager.GetString("ConnectingToValueErrorText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property DoYouWantToContinuePromptText() As String
      Get
        Return ResourceManager.GetString("DoYouWantToContinuePromptText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property DoYouWantToDeleteTheSelectedItemPromptText() As String
      Get
        Return ResourceManager.GetString("DoYouWantToDeleteTheSelectedItemPromptText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property FTPServerPathCannotContainPortNumberText() As String
      Get
        Return ResourceManager.GetString("FTPServerPathCannotContainPortNumberText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property MonitoringText() As String
      Get
        Return ResourceManager.GetString("MonitoringText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property SelectFolderText() As String
      Get
        Return ResourceManager.GetString("SelectFolderText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StartingText() As String
      Get
        Return ResourceManager.GetString("StartingText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StoppedText() As String
      Get
        Return ResourceManager.GetString("StoppedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property StoppingText() As String
      Get
        Return ResourceManager.GetString("StoppingText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property ValueIsStoppedText() As String
      Get
        Return ResourceManager.GetString("ValueIsStoppedText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property YouCannotAddAnotherBackupDestinationText() As String
      Get
        Return ResourceManager.GetString("YouCannotAddAnotherBackupDestinationText", Culture)
      End Get
    End Property

    Friend Shared ReadOnly Property YouMayNeedToRestartThisApplicationText() As String
      Get
        Return ResourceManager.GetString("YouMayNeedToRestartThisApplicationText", Culture)
      End Get
    End Property
  End Class
End Namespace
