Imports System.Data.Entity
Imports S9_Classe_Dados

''' <summary>
''' The active products of the branch whose stock (the effected entries less exits, Classe_ProdServ_Estoque) is zero
''' or negative: the products without stock notice. Aviso_Primario holds the products found.
''' </summary>
Public Class Classe_Aviso_Produtos_Sem_Estoque
    Inherits Classe_Aviso_Lista(Of Prod_Serv)

    Public Class Dados_Aviso
        Public Property Grid_Lista_Produtos As IList = New List(Of Prod_Serv)
    End Class

    Public ReadOnly Property Aviso_Primario As New Dados_Aviso

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial = Ordem_Filial_Atual()
        Dim Ativos = Contexto_Pesquisa.Set(Of Prod_Serv)().Where(Function(P) Not P.Inativo)
        Dim Com_Estoque = Classe_ProdServ_Estoque.Com_Estoque(Ativos, Contexto_Pesquisa.Set(Of View_Movimento_Prod_Serv)(), Contexto_Pesquisa.Set(Of Movimento)(), Filial).Select(Function(P) P.Ordem)
        Return Ativos.Where(Function(P) Not Com_Estoque.Contains(P.Ordem)).OrderBy(Function(P) P.Codigo_Ordenacao)
    End Function

    ''' <summary>Reads the products without stock into Aviso_Primario.</summary>
    Public Function Pesquisar_Aviso_Primario() As Task
        Return Task.Run(Sub()
                            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                                Aviso_Primario.Grid_Lista_Produtos = DirectCast(Monta_Query_Pro(Contexto), IQueryable(Of Prod_Serv)).AsNoTracking().ToList()
                            End Using
                            Envia_Propriedade_Alterada("Aviso_Primario")
                        End Sub)
    End Function

    ''' <summary>Lists the products without stock in Lista (run on a thread of its own by the panel).</summary>
    Public Sub Pesquisar_Dados_Grid()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True)
    End Sub

    Public Overrides Function Atualizar_Aviso() As Task
        Pesquisar_Dados_Grid()
        Return Pesquisar_Aviso_Primario()
    End Function

End Class
