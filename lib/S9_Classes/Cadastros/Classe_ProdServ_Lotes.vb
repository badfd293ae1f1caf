Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The batches of a product (View_Prod_Serv_Lotes), the batches screen of the product register: Pesquisar lists those
''' of the product whose batch number holds the text, in the branch of Controlador_Filtro_Lote; Gravar_Lista_Sync
''' writes the changes made in the list.
''' </summary>
Public Class Classe_ProdServ_Lotes
    Inherits S9Classe_Dados(Of View_Prod_Serv_Lotes)

    Private _Texto As String = ""

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    Public Property Ordem_Prod_Serv As Integer

    ''' <summary>The branch filter of the search, kept for the user.</summary>
    Public ReadOnly Property Controlador_Filtro_Lote As New Classe_Configuracoes_Filtros_ProdServ_Filial("ProdServ_Lotes")

    ''' <summary>Lists the batches of the product whose number holds Texto (all when blank).</summary>
    Public Overloads Sub Pesquisar(Texto As String, Ordem_Prod_Serv As Integer)
        _Texto = If(Texto, "").Trim()
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
        ' A lot has a row per branch, under the same key: read untracked, each row stays its own.
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Rastreamento:=True)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Produto As Integer? = Ordem_Prod_Serv
        Dim Filial = Controlador_Filtro_Lote.Ordem_Filial
        Dim Texto = _Texto
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Prod_Serv_Lotes)().Where(Function(L) L.Ordem_Prod_Serv = Produto)
        If Filial <> 0 Then Consulta = Consulta.Where(Function(L) L.Ordem_Filial = Filial)
        If Texto <> "" Then Consulta = Consulta.Where(Function(L) L.Lote.Contains(Texto))
        Return Consulta.OrderBy(Function(L) L.Data_Validade).ThenBy(Function(L) L.Lote)
    End Function

End Class
