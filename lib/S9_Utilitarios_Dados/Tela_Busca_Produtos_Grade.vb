Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Lists the items (size and colour) of the grade product whose code is given, over Tela_Raiz;
''' the item chosen goes to Selecionou_Grade and the focus to Retorno_Foco. Closing without a
''' choice raises Fechou_Janela and focuses Retorno_Foco_Cancelamento.
''' </summary>
Public Class Tela_Busca_Produtos_Grade
    Inherits Tela_Busca_Produtos_Itens(Of View_Prod_Serv_Grade)

    Public Event Selecionou_Grade(Grade_Selecionada As View_Prod_Serv_Grade)

    ''' <summary>The product and its items.</summary>
    Public Class Classe_Grade
        Public Property Produto_Pai As Prod_Serv
        Public Property Lista As New List(Of View_Prod_Serv_Grade)
    End Class

    Public _Controlador As New Classe_Grade

    Public Sub New(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Retorno_Foco As UIElement, Codigo As String,
                   Optional Retorno_Foco_Cancelamento As UIElement = Nothing,
                   Optional Borda As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
        Carregar(Codigo)
        Exibir(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Retorno_Foco_Cancelamento,
               "Grade - " & If(_Controlador.Produto_Pai Is Nothing, Codigo, _Controlador.Produto_Pai.Nome), _Controlador.Lista,
               Coluna("Código", "Codigo"), Coluna("Tamanho", "Nome_Tamanho"), Coluna("Cor", "Nome_Cor", True))
    End Sub

    Protected Overrides Sub Selecionou(Item As View_Prod_Serv_Grade)
        RaiseEvent Selecionou_Grade(Item)
    End Sub

    ''' <summary>Reads the product of the code (its own code, or one of its items' codes) and its items.</summary>
    Private Sub Carregar(Codigo As String)
        Dim Limpo = Funcoes_Util_Dados.Limpa_Codigo_Produto(Codigo)
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Codigo = Limpo)
                If Produto Is Nothing Then
                    Dim Item = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().FirstOrDefault(Function(G) G.Codigo = Limpo)
                    If Item IsNot Nothing Then
                        Dim Ordem_Produto = If(Item.Ordem_Prod_Serv, 0)
                        Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem_Produto)
                    End If
                End If
                _Controlador.Produto_Pai = Produto
                If Produto IsNot Nothing Then
                    Dim Ordem As Integer? = Produto.Ordem
                    _Controlador.Lista = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().
                        Where(Function(G) G.Ordem_Prod_Serv = Ordem).OrderBy(Function(G) G.Codigo_Tamanho).ThenBy(Function(G) G.Codigo_Cor).ToList()
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine("Grade não carregada: " & ex.Message)
        End Try
    End Sub

End Class
