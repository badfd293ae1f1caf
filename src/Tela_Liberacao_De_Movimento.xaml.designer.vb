<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tela_Liberacao_De_Movimento
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
