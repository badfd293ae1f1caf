Imports S9_Classe_Dados

''' <summary>
''' The product whose FCI the FCI maintenance (Classe_Prod_Serv_FCI_Manutencao) edits: the product controller with the
''' search of the screen's Pesquisar (Acha) and the product being altered (Linha_Alterando).
''' </summary>
Public Class Classe_Prod_Serv_FCI_Manutencao_Produtos
    Inherits Classe_ProdServ

    ''' <summary>Why the last Acha read no product; empty when simply no product has the code.</summary>
    Public Property Mensagem_Erro As String = ""

    ''' <summary>The product being altered (the current row), as the advanced search gives its rows.</summary>
    Public ReadOnly Property Linha_Alterando As Linha_Pesquisa_Avancada_Prod_Serv
        Get
            Return New Linha_Pesquisa_Avancada_Prod_Serv(Linha)
        End Get
    End Property

    ''' <summary>
    ''' Reads the product of code Valor (of key Valor with Usar_Ordem) as Acha1 does; an empty code or "0" keeps the
    ''' product already read (chosen in the advanced search). A search that fails leaves its reason in Mensagem_Erro.
    ''' </summary>
    Public Function Acha(Valor As Object, Usar_Ordem As Boolean) As Boolean
        Mensagem_Erro = ""
        Dim Texto = Convert.ToString(Valor).Trim()
        If Texto = "" OrElse Texto = "0" Then Return Linha IsNot Nothing AndAlso Not Linha_Nova
        Try
            Return Acha1(Texto, Usar_Ordem)
        Catch ex As Exception
            Mensagem_Erro = ex.Message
            Return False
        End Try
    End Function

End Class
