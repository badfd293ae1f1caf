Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Venda_Compra
        Series
    End Enum

End Namespace
