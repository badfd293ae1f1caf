Imports JaltaRioControls

''' <summary>
''' Code-behind for the JaltaRioPopup declared in the matching XAML; adds no members.
''' </summary>
Public Class Ajuda_Filial_Lucratividade

End Class
