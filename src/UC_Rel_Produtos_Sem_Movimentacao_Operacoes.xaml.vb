' A WPF control that switches, in bulk, the flags for each operation type on the controller of the
' report screen that contains it. Each of the two buttons writes one stored boolean into every
' exit flag or every entry flag, and then flips that boolean, so repeated clicks alternate between
' marking all and clearing all. The parent screen is looked up by walking up the visual tree the
' first time it is needed, unless it was set directly.
Imports System.Windows
Imports Xceed.Wpf.DataGrid
Imports S9_Ambiente.Ambiente
Imports S9_Classes.Moeda
Imports JaltaRio_Funcoes.Picker_Generics
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class UC_Rel_Produtos_Sem_Movimentacao_Operacoes

    ''' <summary>
    ''' Cached parent screen; it stays Nothing until the first successful lookup or an explicit set.
    ''' </summary>
    Dim _Tela_Pai As Tela_Rel_Produtos_Sem_Movimentacao
    Public Property Tela_Pai As Tela_Rel_Produtos_Sem_Movimentacao
        Get
            ' The search runs only while the cache is empty, so a lookup that returns Nothing is
            ' tried again on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Rel_Produtos_Sem_Movimentacao)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Produtos_Sem_Movimentacao)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Value the next click writes. It starts True, so the first click marks every exit flag, the
    ''' second clears them, the third marks them again.
    ''' </summary>
    Dim _Marcou_Saida As Boolean = True
    Private Sub Button_Marca_Todos_Saida_Click(sender As Object, e As RoutedEventArgs) Handles Button_Marca_Todos_Saida.Click
        ' Every write goes through Tela_Pai; if no parent screen is found, this first line throws
        ' before any flag changes.
        Tela_Pai.Controlador.Operacoes_Saida_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Pre_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Consignacao = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Venda_De_Produtos_Consignados = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Devolucao_Produtos_Consignados = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Transferencia = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Ajustes_Estoque = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Gratis = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Orcamento_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_DAV = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_DAV_OS = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Devolucao_Fornecedor = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Reserva_Mercadorias = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_VEF = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Entrega_VEF = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Pedido_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Operacoes_Saida_Outros = _Marcou_Saida

        ' The flip ignores the flags' current state, so flags the user ticked by hand are still
        ' all marked on a marking click.
        _Marcou_Saida = Not _Marcou_Saida
    End Sub

    ''' <summary>
    ''' Kept separate from _Marcou_Saida, so the entry and exit groups alternate independently of
    ''' each other.
    ''' </summary>
    Dim _Marcou_Entrada As Boolean = True
    Private Sub Button_Marca_Todos_Entrada_Click(sender As Object, e As RoutedEventArgs) Handles Button_Marca_Todos_Entrada.Click

        Tela_Pai.Controlador.Operacoes_Entrada_Compra = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Compra_Produtos_Consignados = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Recebimento_Consignacao = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Devolucao_Produtos_Consignados = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Transferencia = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Ajuste_Estoque = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Pedido_Compra = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Gratis = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Devolucao_Cliente = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Outros = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Cancelamento_VEF = _Marcou_Entrada
        Tela_Pai.Controlador.Operacoes_Entrada_Cancelamento_Entrega_Realizada_VEF = _Marcou_Entrada

        _Marcou_Entrada = Not _Marcou_Entrada
    End Sub

End Class
