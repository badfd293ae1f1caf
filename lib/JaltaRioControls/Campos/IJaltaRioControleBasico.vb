''' <summary>
''' Os controles da biblioteca que podem receber o foco depois de uma gravação ou de um aviso
''' (Objeto_Foco das telas): campos, botões e listas.
''' </summary>
Public Interface IJaltaRioControleBasico
    Inherits Objeto_IdealGUI
End Interface
