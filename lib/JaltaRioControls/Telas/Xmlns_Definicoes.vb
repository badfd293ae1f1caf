Imports System.Windows.Markup

' The XAML namespace URIs under which the screens declare this library's controls.
<Assembly: XmlnsDefinition("http://schemas.jaltario.com.br", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://JaltaRioControls", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRio.com/winfx/2009/xaml/JaltaRioControls", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRio.com/winfx/2009/xaml/JaltaRioControls/Sliders", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRio.com/winfx/2009/xaml/JaltaRioControls/ToolBars", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRio.com/winfx/xaml/Controls", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRio.com/winfx/xaml/controls", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.JaltaRioControls.com/winfx/2006/xaml/presentation", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://schemas.jaltarioware.com.br/winfx/2014/xaml/presentation", "JaltaRioControls")>
<Assembly: XmlnsDefinition("http://www.mitezo.com.br/JaltaRioControls", "JaltaRioControls")>
<Assembly: XmlnsPrefix("http://schemas.jaltario.com.br", "JaltaRio")>
