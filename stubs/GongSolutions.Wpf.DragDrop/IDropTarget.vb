' Stand-in for gong-wpf-dragdrop (not served).
Public Interface IDropTarget
  Sub DragOver(dropInfo As IDropInfo)
  Sub Drop(dropInfo As IDropInfo)
End Interface
