' Declares a popup control deriving from JaltaRioPopup, adding no members.
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_ProdServ_Busca_Avancada_Foto
    Inherits JaltaRioPopup

End Class
