<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Tela_Movimento_Encomendas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
