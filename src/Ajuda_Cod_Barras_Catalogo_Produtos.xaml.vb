' Defines the barcode help popup as a subclass of JaltaRioPopup that adds no members.
Imports System.Windows
Imports JaltaRioControls

Public Class Ajuda_Cod_Barras_Catalogo_Produtos
    Inherits JaltaRioPopup
End Class
