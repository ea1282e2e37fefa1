' The XAML namespace of the database library's resources.
<Assembly: System.Windows.Markup.XmlnsDefinition("http://galdelio.co.nz/MyriadDatabaseCore6/XAML", "GaldeLio.MyriadDatabaseCore6.My.Resources")>
