Namespace Enumerador

    Public Enum Teclado_Leitor_Contagem
        Por_Produto
        Produto_Serv_Serie
    End Enum

End Namespace
