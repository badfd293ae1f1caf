Namespace Enumerador

    Public Enum Codigo_Regime_Tributario
        Nao_Informar
    End Enum

End Namespace
