' Four toast icon kinds, valued 0 to 3 in declared order.
Namespace MyriadPlayoutBackup6
Public Enum ToastIconTypeEnum
  None
  Info
  Warning
  ''' <summary>
  ''' Brackets let the keyword Error serve as a member name.
  ''' </summary>
  [Error]
End Enum

End Namespace
