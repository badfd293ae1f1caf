<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tela_Encomenda_Pedido_Compra
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
