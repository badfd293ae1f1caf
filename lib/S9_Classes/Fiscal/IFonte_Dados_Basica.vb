''' <summary>A row type of a fixed list of codes (Classe_Fonte_Dados_Basica): an instance gives the whole list.</summary>
Public Interface IFonte_Dados_Basica(Of T)

    Function Itens() As IEnumerable(Of T)

End Interface
