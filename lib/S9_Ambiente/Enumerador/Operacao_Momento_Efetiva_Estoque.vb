Namespace Enumerador

    Public Enum Operacao_Momento_Efetiva_Estoque
        Sempre
        EFETIVAR
        Confirmado_Entrega
        Ao_Entregar
        NA_ENTREGA
        No_Gravar
        No_Fechamento
        Efetiva_Ao_Gravar
    End Enum

End Namespace
