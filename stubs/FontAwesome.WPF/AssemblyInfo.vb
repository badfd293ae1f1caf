' Stand-in for FontAwesome.WPF: the XAML namespace its markup uses.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.fontawesome.io/icons/", "FontAwesome.WPF")>
