' Popup page with no members of its own, shown after printing.
Imports System.Windows.Controls
Imports S9_Classe_Dados
Public Class Ajuda_Marcar_Produtos_Como_Inativos
    Inherits JaltaRioControls.JaltaRioPopup
End Class
