Imports JaltaRio_Funcoes

''' <summary>The kinds of the daily finance report: every movement of the kinds ticked, or only those whose finance is still pending.</summary>
Public Enum Tipo_Relatorio_Financeiro_Diario
    <Enumerador(0, "Movimentação")> Movimentacao = 0
    <Enumerador(1, "Pendências")> Pendencias = 1
End Enum
