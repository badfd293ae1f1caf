''' <summary>How the accounts search of a finance screen looks for accounts.</summary>
Public Enum Tipos_Pesquisa_Financeiro
    ''' <summary>By the filters of Pesquisa_Filtro.</summary>
    Por_Filtros
    ''' <summary>By the filters of Pesquisa_Filtro (the cheque and card lists).</summary>
    Pesquisa_Por_Filtro
    ''' <summary>By the cheque's CMC-7 line or the account's number typed in Codigo_Digitavel.</summary>
    Pesquisa_Por_Codigo_Interno_De_Barras
    ''' <summary>The receivables of the filters.</summary>
    Contas_Receber
End Enum
