Namespace Enumerador

    Public Enum Situacao_Entrega
        Aberto
        Alterado
        Concluido
        AGUARDAR
        ENTREGANDO
        FINALIZADO
    End Enum

End Namespace
