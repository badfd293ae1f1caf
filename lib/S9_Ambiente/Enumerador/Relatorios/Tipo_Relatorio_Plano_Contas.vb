Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Plano_Contas
        Plano_Contas_Recebimento
        ANALITICO
    End Enum

End Namespace
