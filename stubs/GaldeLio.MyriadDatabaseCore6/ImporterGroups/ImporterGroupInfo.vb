' Stand-in for the database library's ImporterGroupInfo (only the AutoImporter uses it).
Imports System.ComponentModel
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadMediaEngineCore6
Imports Newtonsoft.Json

Namespace ImporterGroups

  Public Class ImporterGroupInfo
    Public Property Reference As Integer
    Public Property Guid As Guid
    Public Property Name As String
    Public Property LastModifiedUtc As Date
  End Class

End Namespace
