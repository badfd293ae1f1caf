''' <summary>
''' The data class of the future cash-flow report.
''' </summary>
Public Interface IClasse_Fluxo_Caixa_Relatorio

    ''' <summary>The branch chosen for the report (a sub-table detail of the screen).</summary>
    ReadOnly Property Detalhe_Filial As Object

    ''' <summary>The kind of report chosen.</summary>
    ReadOnly Property Tipo As [Enum]

    ''' <summary>Reads the initial balance from the bank balances (a failure is thrown).</summary>
    Sub Pesquisa_Saldo()

    ''' <summary>Builds and shows the report of the chosen kind; Pesquisa_Concluida follows the reading.</summary>
    Function Imprimir() As Task

    Event Pesquisa_Concluida(ex As Exception)

End Interface
