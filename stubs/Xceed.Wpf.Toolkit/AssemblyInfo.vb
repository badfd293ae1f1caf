' Stand-in for the Xceed WPF Toolkit (assembly Xceed.Wpf.Toolkit): the XAML namespace its markup uses.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: XmlnsPrefix("http://schemas.xceed.com/wpf/xaml/toolkit", "xctk")>
