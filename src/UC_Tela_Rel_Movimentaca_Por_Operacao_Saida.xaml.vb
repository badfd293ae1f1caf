' A user control whose two buttons each set a whole group of operation-type flags on the parent
' report screen's controller in one click: one button covers the exit types and the other the
' entry types. Each button alternates between setting every flag in its group to True and to
' False. The parent screen is found once by walking up the visual tree and then cached.
Imports JaltaRio_Funcoes
Imports System.Windows

Public Class UC_Tela_Rel_Movimentaca_Por_Operacao_Saida

    ''' <summary>
    ''' Cache for the parent screen; it stays Nothing until the property is first read or assigned.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Movimentacao_Por_Operacao

    Public Property Tela_Pai As Tela_Rel_Movimentacao_Por_Operacao
        Get
            ' Lookup runs only while the cache is empty, so if the search returns Nothing it is
            ' simply repeated on the next read.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Movimentacao_Por_Operacao)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Movimentacao_Por_Operacao)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Value the exit button writes on its next click; it starts True, so the first click checks
    ''' every exit type.
    ''' </summary>
    Private _Marcou_Saida As Boolean = True
    Private _Marcou_Entrada As Boolean = True

    ''' <summary>
    ''' Writes the same value to all 17 exit flags. For example, the first click sets them all True
    ''' and the second sets them all False.
    ''' </summary>
    Private Sub Button_Marca_Todos_Saida_Click(sender As Object, e As RoutedEventArgs) Handles Button_Marca_Todos_Saida.Click

        Tela_Pai.Controlador.Tipo_Operacao_Saida_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Pre_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Consignacao = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Venda_De_Produtos_Consignados = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Devolucao_Produtos_Consignados = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Transferencia = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Ajustes_Estoque = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Gratis = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Orcamento_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_DAV = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_DAV_OS = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Devolucao_Fornecedor = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Reserva_Mercadorias = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_VEF = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Entrega_VEF = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Pedido_Venda = _Marcou_Saida
        Tela_Pai.Controlador.Tipo_Operacao_Saida_Outros = _Marcou_Saida

        ' Flipped only after the writes. The toggle reads just this field, so flags changed
        ' individually elsewhere do not affect what the next click writes.
        _Marcou_Saida = Not _Marcou_Saida

    End Sub

    ''' <summary>
    ''' Same toggle for the 12 entry flags, with its own state kept apart from the exit button's.
    ''' </summary>
    Private Sub Button_Marca_Todos_Entrada_Click(sender As Object, e As RoutedEventArgs) Handles Button_Marca_Todos_Entrada.Click

        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Compra = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Compra_Produtos_Consignados = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Recebimento_Consignacao = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Devolucao_Produtos_Consignados = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Transferencia = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Ajuste_Estoque = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Pedido_Compra = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Gratis = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Devolucao_Cliente = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Outros = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Cancelamento_VEF = _Marcou_Entrada
        Tela_Pai.Controlador.Tipo_Operacao_Entrada_Cancelamento_Entrega_Realizada_VEF = _Marcou_Entrada

        _Marcou_Entrada = Not _Marcou_Entrada

    End Sub

End Class
