''' <summary>
''' The choices of the complete selling-price calculation: the price table whose prices are calculated and adjusted
''' (Ordem_Tabela_Preco_Original, the screen's destination table) and the rounding, as in the simplified one; the entry
''' invoice whose costs are taken (Nota_Fiscal: its number; empty: the products' own costs); the row chosen in the list
''' (Lista_Selecao) and whether the employee picks the products to adjust (Manipulacao_Pode_Alterar_Preco_Tabela).
''' </summary>
Public Class Classe_Calculo_Preco_Venda_Completo_Filtro
    Inherits Classe_Calculo_Preco_Venda_Filtro

    Private _Nota_Fiscal As String = ""
    Public Property Nota_Fiscal As String
        Get
            Return _Nota_Fiscal
        End Get
        Set(value As String)
            SetProperty(_Nota_Fiscal, If(value, ""))
        End Set
    End Property

    Private _Lista_Selecao As Linha_Calculo_Preco_Venda_Completo
    Public Property Lista_Selecao As Linha_Calculo_Preco_Venda_Completo
        Get
            Return _Lista_Selecao
        End Get
        Set(value As Linha_Calculo_Preco_Venda_Completo)
            SetProperty(_Lista_Selecao, value)
        End Set
    End Property

    Private _Manipulacao_Pode_Alterar_Preco_Tabela As Boolean
    Public Property Manipulacao_Pode_Alterar_Preco_Tabela As Boolean
        Get
            Return _Manipulacao_Pode_Alterar_Preco_Tabela
        End Get
        Set(value As Boolean)
            SetProperty(_Manipulacao_Pode_Alterar_Preco_Tabela, value)
        End Set
    End Property

End Class
