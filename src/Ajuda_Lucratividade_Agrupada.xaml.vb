Imports JaltaRioControls

''' <summary>
''' Code-behind for the help JaltaRioPopup declared in XAML; adds no members.
''' </summary>
Public Class Ajuda_Lucratividade_Agrupada

End Class
