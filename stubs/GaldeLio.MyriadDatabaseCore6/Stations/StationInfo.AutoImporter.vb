' Stand-in for the database library's station information: the members the AutoImporter calls.
Namespace Stations

  Partial Public Class StationInfo

    Public Enum StationTypeEnum
      All
    End Enum

  End Class

End Namespace
