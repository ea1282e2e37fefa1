' Stand-in for the database library's AzureSettings: the members the AutoImporter calls.
Namespace AzureMethods

  Partial Public Class AzureSettings
    Public Property SharedSettings As SharedSettings
    Public Property DatabasesLocationSettings As New DatabasesLocationSettingsClass
    Public Property AutoImporterSettings As String

    Public Class DatabasesLocationSettingsClass
      Public Property databaseName As String = ""
    End Class
  End Class

End Namespace
