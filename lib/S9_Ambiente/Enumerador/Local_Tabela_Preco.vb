Namespace Enumerador

    Public Enum Local_Tabela_Preco
        Todos
        Saida_de_Itens
        Entrada_de_Itens
    End Enum

End Namespace
