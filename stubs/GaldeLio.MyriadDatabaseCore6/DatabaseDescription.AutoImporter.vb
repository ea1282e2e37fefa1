' Stand-in for the database library's DatabaseDescription: the members the AutoImporter calls.
Imports System.IO

Partial Public Class DatabaseDescription

  Public Enum DatabaseTypeEnum
    MyriadPlayout
  End Enum

End Class
