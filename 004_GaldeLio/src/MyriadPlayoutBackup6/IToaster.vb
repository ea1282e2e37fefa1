Namespace MyriadPlayoutBackup6
''' <summary>
''' A window that can show and hide a tray toast.
''' </summary>
Public Interface IToaster
  Sub ShowToast(title As String, text As String, icon As ToastIconTypeEnum)
  Sub HideToast()
End Interface
End Namespace
