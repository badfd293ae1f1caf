Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Lists the editions of the edition product whose code is given (its own code, or an edition's
''' full code), over Tela_Raiz; the edition chosen goes to Selecionou_Edicao and the focus to
''' Retorno_Foco. Closing without a choice raises Fechou_Janela and focuses Retorno_Foco_Cancelamento.
''' An edition's full code is the product's code followed by the edition's own code.
''' </summary>
Public Class Tela_Busca_Produtos_Edicao
    Inherits Tela_Busca_Produtos_Itens(Of View_Prod_Serv_Edicao)

    Public Event Selecionou_Edicao(Edicao_Selecionada As View_Prod_Serv_Edicao)

    Private _Produto As Prod_Serv
    Private _Edicoes As New List(Of View_Prod_Serv_Edicao)

    Public Sub New(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Retorno_Foco As UIElement, Codigo As String,
                   Optional Retorno_Foco_Cancelamento As UIElement = Nothing,
                   Optional Borda As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
        Carregar(Codigo)
        Exibir(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Retorno_Foco_Cancelamento,
               "Edições - " & If(_Produto Is Nothing, Codigo, _Produto.Nome), _Edicoes,
               Coluna("Edição", "Codigo"), Coluna("Código completo", "Codigo_Completo", True))
    End Sub

    Protected Overrides Sub Selecionou(Item As View_Prod_Serv_Edicao)
        RaiseEvent Selecionou_Edicao(Item)
    End Sub

    Private Sub Carregar(Codigo As String)
        Dim Limpo = Funcoes_Util_Dados.Limpa_Codigo_Produto(Codigo)
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Edicoes = Contexto.Set(Of View_Prod_Serv_Edicao)().AsNoTracking()
                _Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Codigo = Limpo)
                If _Produto Is Nothing Then
                    Dim Edicao = Edicoes.FirstOrDefault(Function(E) E.Codigo_Completo = Limpo)
                    If Edicao IsNot Nothing AndAlso Limpo.EndsWith(If(Edicao.Codigo, "")) Then
                        Dim Base = Limpo.Substring(0, Limpo.Length - If(Edicao.Codigo, "").Length)
                        _Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Codigo = Base)
                    End If
                End If
                If _Produto IsNot Nothing Then
                    Dim Codigo_Produto = _Produto.Codigo
                    _Edicoes = Edicoes.Where(Function(E) E.Codigo_Completo = Codigo_Produto & E.Codigo).OrderBy(Function(E) E.Codigo).ToList()
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine("Edições não carregadas: " & ex.Message)
        End Try
    End Sub

End Class
