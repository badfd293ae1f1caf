Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios
        Consignado
        Parcelas_Vencidas
        Parcelas
        Nota_Fiscal
        Vendas_em_Observacoes
        Pre_Vendas
    End Enum

End Namespace
