Public Partial Class UC_Movimento_Saidas_Faixa_Grande

End Class
