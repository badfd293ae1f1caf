' Stand-in for Xceed DataGrid for WPF (assembly Xceed.Wpf.DataGrid.v5.4): the XAML namespace its markup uses.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/datagrid", "Xceed.Wpf.DataGrid")>
<Assembly: XmlnsPrefix("http://schemas.xceed.com/wpf/xaml/datagrid", "xcdg")>
