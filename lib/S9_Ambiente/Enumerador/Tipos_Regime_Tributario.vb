Namespace Enumerador

    Public Enum Tipos_Regime_Tributario
        Nenhum = 0
        Simples_Nacional_ME_EPP = 1
        Nao_Optante = 3
    End Enum

End Namespace
