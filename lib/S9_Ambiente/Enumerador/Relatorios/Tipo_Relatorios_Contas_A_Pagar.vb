Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Contas_A_Pagar
        Analitico_Contas_Pagas
        Analitico_Contas_Pagar
        Relatorio_de_Cupons_Vendidos
        Todos
        Relatorio_por_Pedido
        Relatorio_de_OS
        Analitico
        Sintetico
        NFE_NCM
        Detalhe_por_NCM
    End Enum

End Namespace
