Public Partial Class UC_Movimento_Entradas_Faixa_Grande

End Class
