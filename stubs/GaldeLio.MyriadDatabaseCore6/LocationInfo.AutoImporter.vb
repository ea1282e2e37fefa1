' Stand-in for the database library's LocationInfo: the members the AutoImporter calls.
Partial Public Class LocationInfo

  Public Enum SoftwareTypeEnum
    AutoImporter
  End Enum

End Class
