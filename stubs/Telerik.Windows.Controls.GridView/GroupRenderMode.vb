' Stand-in for Telerik UI for WPF's grid group render modes.
Namespace Global.Telerik.Windows.Controls

  Public Enum GroupRenderMode
    Nested
    Flat
  End Enum

End Namespace
