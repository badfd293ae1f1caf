Namespace Enumerador.Financeiro

    Public Enum Unidade_Medida_Intervalo
        Dias
        Meses
    End Enum

End Namespace
