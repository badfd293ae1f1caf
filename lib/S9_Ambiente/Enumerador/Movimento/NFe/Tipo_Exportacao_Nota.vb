Namespace Enumerador.Movimento.NFe

    Public Enum Tipo_Exportacao_Nota
        Emitidas
        Recebidas
    End Enum

End Namespace
