Namespace Enumerador.Relatorios

    ''' <summary>The layouts of the product movement report (the entries its screen's list offers).</summary>
    Public Enum Tipo_Relatorio_Movimentacao_Produto
        Reajuste
        Lista
        Detalhado
    End Enum

End Namespace
