Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Venda_Compra
        Vendas
        Series
    End Enum

End Namespace
