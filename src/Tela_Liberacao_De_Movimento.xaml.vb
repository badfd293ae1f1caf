Partial Public Class Tela_Liberacao_De_Movimento


End Class
