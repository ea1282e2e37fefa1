' Stand-in for GaldeLio.MyriadCore6's replication directions (the GaldeLio library can't be had); Out and
' In are the names the AutoImporter uses for Upload and Download.
Namespace Connections
  Public Enum ReplicationDirectionEnum
    Upload
    Download
    Out = Upload
    [In] = Download
  End Enum
End Namespace
