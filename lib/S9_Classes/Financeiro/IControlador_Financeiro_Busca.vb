Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>
''' A controller the accounts search screen drives: its filters, payables or receivables, the screen it serves,
''' how it searches, the page size, the search itself and who is told when it ends or fails.
''' </summary>
Public Interface IControlador_Financeiro_Busca

    ReadOnly Property Pesquisa_Filtro As Classe_Financeiro_Contas_Filtros_v2
    ReadOnly Property Tipo_RecPag As Pagar_Receber
    ReadOnly Property Tela_Origem As Tela_De_Origem
    Property Tipo_Pesquisa As Tipos_Pesquisa_Financeiro
    Property Qtde_Por_Pagina As Integer

    Sub Pesquisar()

    ''' <summary>The search from its first page; Atualizar: in a fresh context; Acrescentar: added to the rows listed.</summary>
    Sub Pesquisar(Atualizar As Boolean, Acrescentar As Boolean)

    ''' <summary>Acao runs each time a search ends with its rows in Lista.</summary>
    Sub Adicionar_Handler_Pesquisa_Concluida(Acao As Action)

    ''' <summary>Acao runs each time a search ends without rows because it failed.</summary>
    Sub Adicionar_Handler_Pesquisa_Cancelada(Acao As Action)

End Interface
