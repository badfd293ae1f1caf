''' <summary>
''' What a fiscal sale asks of the product search besides the text: whether the tax class of each item is wanted, for the
''' operation of the sale (Ordem_Operacao) and the customer's state (Estado_Cliente).
''' </summary>
Public Class Configuracao_Busca_Prod_Serv

    Public Property Buscar_Classe_Imposto As Boolean
    Public Property Ordem_Operacao As Integer
    Public Property Estado_Cliente As String = ""

End Class
