Imports JaltaRioControls

''' <summary>
''' The JaltaRioPopup base type comes from the XAML root, so this name must match its x:Class.
''' </summary>
Public Class Ajuda_Tipo_Frete

End Class
