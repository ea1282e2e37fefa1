' Stand-in for Telerik UI for WPF (not served): the XAML namespace of these controls.
<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>
