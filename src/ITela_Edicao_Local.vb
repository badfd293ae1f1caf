''' <summary>
''' Contract for an edit screen hosted by a simple search screen: it receives its parent through
''' Configura, then creates, edits, or focuses a record.
''' </summary>
Public Interface ITela_Edicao_Local

    Sub Configura(ByVal Tela_Pai As S9_Telas.Tela_Busca_Simples)
    Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean
    Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False)
    Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False)

End Interface
