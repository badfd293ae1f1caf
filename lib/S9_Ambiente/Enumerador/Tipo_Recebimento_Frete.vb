Namespace Enumerador

    Public Enum Tipo_Recebimento_Frete
        Com_CIF
        Sem_CIF
        Pago_Junto
    End Enum

End Namespace
