Partial Public Class Tela_Carta_Cliente_Conta_Caderno

End Class
