Namespace Enumerador.Financeiro

    Public Enum Colunas_Juros
        DESAGIO
        SUBTOTAL
        VALOR_CORRECAO
        VALOR_JUROS
        VALOR_MULTA
        MOTIVO
        VALOR_ENCARGOS_JUROS_REAIS
    End Enum

End Namespace
