Imports JaltaRioControls
Imports S9_Telas.Lib

''' <summary>
''' Code-behind adds no members; the JaltaRioPopup XAML root supplies the behaviour.
''' </summary>
Public Class Ajuda_Plano_Contas_Devolucao_Cheques

End Class
