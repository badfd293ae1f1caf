Imports JaltaRioControls

Partial Public Class Tela_Rel_Entradas_Saidas
    Inherits JaltaRioTela_Acoplavel

End Class
