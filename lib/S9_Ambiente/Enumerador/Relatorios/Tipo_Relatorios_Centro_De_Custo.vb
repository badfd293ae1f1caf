Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Centro_De_Custo
        Consumo
    End Enum

End Namespace
