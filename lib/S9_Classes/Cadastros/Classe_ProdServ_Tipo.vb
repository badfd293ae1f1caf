Imports S9_Ambiente.Enumerador

''' <summary>
''' The kinds of product or service (Prod_Serv.Tipo) the product register offers.
''' </summary>
Public Class Classe_ProdServ_Tipo

    ''' <summary>An item of the kind list: the code kept in Prod_Serv.Tipo and the name shown.</summary>
    Public Class Fonte_Dados_Detalhe
        Public Property Codigo As String
        Public Property Nome As String
    End Class

    ''' <summary>The kinds the register's Tipo box lists, those the product search reads (Classe_ProdServ_Filtros.Tipos_Selecionados).</summary>
    Public Shared ReadOnly Property Lista As New List(Of Fonte_Dados_Detalhe) From {
        Tipo(Tipos_Prod_Serv.Normal, "Produto"), Tipo(Tipos_Prod_Serv.Grade, "Produto com grade"), Tipo(Tipos_Prod_Serv.Edicao, "Produto com edição"),
        Tipo(Tipos_Prod_Serv.Lote, "Produto com lote"), Tipo(Tipos_Prod_Serv.Serie, "Produto com série"), Tipo(Tipos_Prod_Serv.Servico, "Serviço")}

    Private Shared Function Tipo(Item As Tipos_Prod_Serv, Nome As String) As Fonte_Dados_Detalhe
        Return New Fonte_Dados_Detalhe With {.Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Item)), .Nome = Nome}
    End Function

End Class
