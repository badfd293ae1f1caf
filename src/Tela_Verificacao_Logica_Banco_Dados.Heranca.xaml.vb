''' <summary>
''' Gives Tela_Verificacao_Logica_Banco_Dados JaltaRioControls.JaltaRioTela_Acoplavel as its base
''' class.
''' </summary>
Public Class Tela_Verificacao_Logica_Banco_Dados
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
