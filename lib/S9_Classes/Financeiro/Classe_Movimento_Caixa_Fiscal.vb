''' <summary>
''' The movement of a cash register in the fiscal edition's cash screen (Tela_Caixa_Movimento_Fiscal): the register's
''' movement as Classe_Movimento_Caixa_v2 keeps it; the screen shows no extra amounts and no credit information.
''' </summary>
Public Class Classe_Movimento_Caixa_Fiscal
    Inherits Classe_Movimento_Caixa_v2

End Class
