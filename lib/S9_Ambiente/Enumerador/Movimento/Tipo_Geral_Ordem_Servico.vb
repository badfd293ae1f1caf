Namespace Enumerador.Movimento

    Public Enum Tipo_Geral_Ordem_Servico
        Produto
    End Enum

End Namespace
