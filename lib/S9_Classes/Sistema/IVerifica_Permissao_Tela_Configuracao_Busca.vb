''' <summary>
''' A screen that opens a search and answers whether the user may open that search's configuration.
''' </summary>
Public Interface IVerifica_Permissao_Tela_Configuracao_Busca
    ReadOnly Property Pode_Acessar_Tela_Configuracao_Busca As Boolean
End Interface
