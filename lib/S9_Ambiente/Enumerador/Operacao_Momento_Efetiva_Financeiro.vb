Namespace Enumerador

    Public Enum Operacao_Momento_Efetiva_Financeiro
        Ao_Gravar
        Sim
        Gravar
    End Enum

End Namespace
