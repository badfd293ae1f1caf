'''<summary>
'''UC_Movimento_Ordem_Servico_Filtro
'''</summary>
Partial Public Class UC_Movimento_Ordem_Servico_Filtro

End Class
