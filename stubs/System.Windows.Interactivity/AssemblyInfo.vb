' Stand-in for System.Windows.Interactivity (the Blend behaviours library): the XAML namespace its markup uses.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactivity", "System.Windows.Interactivity")>
