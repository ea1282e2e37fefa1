' Stand-in for Telerik UI for WPF (not served here): its XAML namespace maps to these stand-in controls.
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>
