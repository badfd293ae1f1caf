Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Contas
        Faturamento
        Detalhado
        Geral
        A_Pagar
        Analitico
        Sintetico
        Contas_A_Receber
        Contas_Originais
        Cheques
        Lancamento
        Saldo_Contas
    End Enum

End Namespace
