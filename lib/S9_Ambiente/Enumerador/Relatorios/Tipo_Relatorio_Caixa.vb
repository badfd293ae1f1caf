Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Caixa
        POR_VALOR_DATA_INICIAL_OU_PERIODO
        POR_VALOR_DATA_FINAL
    End Enum

End Namespace
