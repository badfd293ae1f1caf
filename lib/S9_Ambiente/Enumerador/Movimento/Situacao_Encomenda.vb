Namespace Enumerador.Movimento

    Public Enum Situacao_Encomenda
        Pendente
        Entregue
        Cancelada
    End Enum

End Namespace
