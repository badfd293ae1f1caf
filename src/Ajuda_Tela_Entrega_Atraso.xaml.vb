' Declares a popup type that inherits JaltaRioPopup and adds no members of its own.
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports System.Windows
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

Public Class Ajuda_Tela_Entrega_Atraso

	Inherits JaltaRioPopup

#Region "PROPRIEDADES"

#End Region

End Class
