''' <summary>The fixed list of codes of the row type T (the combos of the tax screens), read once.</summary>
Public Class Classe_Fonte_Dados_Basica(Of T As {IFonte_Dados_Basica(Of T), New})

    Public Shared ReadOnly Property Instancia As New Classe_Fonte_Dados_Basica(Of T)

    Public ReadOnly Property Lista As List(Of T) = New T().Itens().ToList()

End Class
