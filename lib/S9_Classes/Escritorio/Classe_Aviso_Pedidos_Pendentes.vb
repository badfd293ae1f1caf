Imports System.Data.Entity
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

''' <summary>
''' The purchase orders of the branch not received yet (typed or confirmed, not undone by the entry their goods came
''' in by), the oldest first: the pending orders notice. Aviso_Primario holds the orders found; Pesquisar_Dados_Grid also lists them in Lista.
''' </summary>
Public Class Classe_Aviso_Pedidos_Pendentes
    Inherits Classe_Aviso_Lista(Of View_Movimento_Pesquisa)

    Public Class Dados_Aviso
        Public Property Grid_Pedidos_Pendentes As IList = New List(Of View_Movimento_Pesquisa)
    End Class

    Public ReadOnly Property Aviso_Primario As New Dados_Aviso

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Tipos = {Operacao_Entrada.Pedido_Compra, Operacao_Entrada.Pedido_de_Compra}.Select(Function(T) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))).ToList()
        Dim Filial = Ordem_Filial_Atual()
        Return Contexto_Pesquisa.Set(Of View_Movimento_Pesquisa)().
            Where(Function(M) M.Ordem_Filial = Filial AndAlso Tipos.Contains(M.Tipo) AndAlso Not M.Desefetivado).
            OrderBy(Function(M) M.Data)
    End Function

    ''' <summary>Reads the pending orders into Aviso_Primario.</summary>
    Public Function Pesquisar_Aviso_Primario() As Task
        Return Task.Run(Sub()
                            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                                Aviso_Primario.Grid_Pedidos_Pendentes = DirectCast(Monta_Query_Pro(Contexto), IQueryable(Of View_Movimento_Pesquisa)).AsNoTracking().ToList()
                            End Using
                            Envia_Propriedade_Alterada("Aviso_Primario")
                        End Sub)
    End Function

    ''' <summary>Lists the pending orders in Lista (run on a thread of its own by the panel).</summary>
    Public Sub Pesquisar_Dados_Grid()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True)
    End Sub

    Public Overrides Function Atualizar_Aviso() As Task
        Pesquisar_Dados_Grid()
        Return Pesquisar_Aviso_Primario()
    End Function

End Class
