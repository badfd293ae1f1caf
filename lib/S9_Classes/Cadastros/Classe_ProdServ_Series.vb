Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The serial numbers of a product (View_Prod_Serv_Series), the series screen of the product register: Pesquisar lists
''' those of the product that hold the text, in the branch of Controlador_Filtro_Serie.
''' </summary>
Public Class Classe_ProdServ_Series
    Inherits S9Classe_Dados(Of View_Prod_Serv_Series)

    Private _Texto As String = ""

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>The branch filter of the search, kept for the user.</summary>
    Public ReadOnly Property Controlador_Filtro_Serie As New Classe_Configuracoes_Filtros_ProdServ_Filial("ProdServ_Series")

    ''' <summary>Lists the serial numbers of the product that hold Texto (all when blank).</summary>
    Public Overloads Sub Pesquisar(Texto As String, Ordem_Prod_Serv As Integer)
        _Texto = If(Texto, "").Trim()
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Produto = Ordem_Prod_Serv
        Dim Filial = Controlador_Filtro_Serie.Ordem_Filial
        Dim Texto = _Texto
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Prod_Serv_Series)().Where(Function(S) S.Ordem_Prod_Serv = Produto)
        If Filial <> 0 Then Consulta = Consulta.Where(Function(S) S.Ordem_Filial = Filial)
        If Texto <> "" Then Consulta = Consulta.Where(Function(S) S.Serie.Contains(Texto))
        Return Consulta.OrderBy(Function(S) S.Serie)
    End Function

End Class
