''' <summary>
''' Gives Tela_Rel_Plano_Contas JaltaRioControls.JaltaRioTela_Acoplavel as its base class.
''' </summary>
Public Class Tela_Rel_Plano_Contas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
