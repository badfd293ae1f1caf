''' <summary>A value the inventory is priced at (Classe_Inventario_Relatorio.Tabela_Preco): the branch's cost, its average cost or a price table (its Ordem).</summary>
Public Class Tabela_Preco_Inventario

    Public Property Tabela_Preco As Integer
    Public Property Nome As String

End Class
