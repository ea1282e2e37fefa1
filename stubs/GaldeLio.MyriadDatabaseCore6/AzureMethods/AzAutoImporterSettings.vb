' Stand-in for the database library's AzAutoImporterSettings: the members the AutoImporter calls.
Namespace AzureMethods

  Partial Public Class AzAutoImporterSettings
  End Class

End Namespace
