' Stand-in for the database library's WriteImporterGroupParams (only the AutoImporter uses it).
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports Newtonsoft.Json

Namespace ImporterGroups.Storage

  Public Class WriteImporterGroupParams
    Public Property PreserveLastModifiedDate As Boolean
  End Class

End Namespace
