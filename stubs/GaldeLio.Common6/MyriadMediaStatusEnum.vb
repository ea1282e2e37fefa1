' Stand-in for GaldeLio.Common6: the status flags of a media item.
<Flags>
Public Enum MyriadMediaStatusEnum
  None = 0
  Deleted = 1
End Enum
