Partial Public Class Tela_Cobranca_Manutencao_Email

End Class
