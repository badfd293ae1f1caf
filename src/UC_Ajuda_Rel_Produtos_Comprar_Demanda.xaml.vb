''' <summary>
''' Name must match x:Class in the XAML, not the file name; the base class comes from the XAML root.
''' </summary>
Public Class ComprarDemandaHelpPopup


End Class
