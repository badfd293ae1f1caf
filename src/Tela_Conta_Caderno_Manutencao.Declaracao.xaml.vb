Partial Public Class Tela_Conta_Caderno_Manutencao

End Class
