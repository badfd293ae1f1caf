''' <summary>
''' Declares an empty class with no members here.
''' </summary>
Class Tela_Movimento_Despesas_Acessorias


End Class
