Partial Public Class UC_Movimento_Saidas_Faixa_Pequena

End Class
