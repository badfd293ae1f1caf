Partial Public Class UC_Movimento_Entradas_Faixa_Pequena

End Class
