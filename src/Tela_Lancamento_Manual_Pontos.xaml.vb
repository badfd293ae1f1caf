Partial Public Class Tela_Lancamento_Manual_Pontos

End Class
