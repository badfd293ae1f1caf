Namespace Enumerador

    Public Enum Fiscal_Estado_ECF
        Sem_Resposta
        Livre
        SEM_COMUNICACAO
    End Enum

End Namespace
