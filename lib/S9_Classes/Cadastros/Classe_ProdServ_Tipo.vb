''' <summary>
''' The kinds of product or service (Prod_Serv.Tipo) the product register offers.
''' </summary>
Public Class Classe_ProdServ_Tipo

    ''' <summary>An item of the kind list: the code kept in Prod_Serv.Tipo and the name shown.</summary>
    Public Class Fonte_Dados_Detalhe
        Public Property Codigo As String
        Public Property Nome As String
    End Class

End Class
