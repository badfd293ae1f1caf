Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios
        Consignado
        Parcelas_Vencidas
        Parcelas
        Nota_Fiscal
        Vendas_em_Observacoes
        Pre_Vendas
        ' The three product searches stay last: the general report names them as the settings do and leaves out those not used.
        Pesquisa1
        Pesquisa2
        Pesquisa3
    End Enum

End Namespace
