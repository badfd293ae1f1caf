''' <summary>
''' Row of the table Contagem_Estoque: a stock count (its number, description, situation - started or concluded - and
''' the kind of products it counts); its items are Contagem_Estoque_Itens.
''' </summary>
Public Class Contagem_Estoque
    Inherits Contagem_Estoque_Detalhe

End Class
