''' <summary>
''' Report of the profitability of the sales by product: the profitability report (Classe_Lucratividade_Relatorio)
''' with one line per product sold.
''' </summary>
Public Class Classe_Lucratividade_Por_Produto_Relatorio
    Inherits Classe_Lucratividade_Relatorio

    Public Sub New()
        Agrupar_Por = Agrupamentos.Produto
    End Sub

End Class
