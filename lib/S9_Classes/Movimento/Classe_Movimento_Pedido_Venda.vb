Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The delivery of a confirmed sales order: each item keeps in Saldo what is still to be delivered (an order never
''' delivered starts with its whole quantity). A delivery makes a new sale of the operation chosen, of the order's
''' customer and branch, that names the order (Ordem_Movimento_Referenciado): the whole balance (Confirmar_Saida) or
''' part of one line (Validar_Dividir_Linha, then Entrega_Parcial). The order's balances are written with it; once
''' nothing is left to deliver, the order stops counting in the stock (the sales made from it count now).
''' </summary>
Public Class Classe_Movimento_Pedido_Venda
    Inherits BindableBase

    Private ReadOnly _Pedido As Classe_Movimento
    Private _Item_Dividir As Movimento_Item

    Public Sub New(Pedido As Classe_Movimento)
        _Pedido = Pedido
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Detalhe_Operacao.Filtro = Function(O) O.Entrada_Saida = Saida
        Dim Itens = Pedido.Controlador_Itens.Lista_Sem_Excluidos
        If Not Itens.Any(Function(I) I.Linha_Banco_Dados.Saldo > 0) AndAlso Not Pedido.Linha.Desefetivado_Estoque Then
            For Each Item In Itens
                Item.Linha_Banco_Dados.Saldo = Item.Quantidade
            Next
        End If
        Atualiza_Lista()
    End Sub

    ''' <summary>The exit operation of the sale the delivery makes (exit operations only).</summary>
    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The order's items still to be delivered (Saldo above zero).</summary>
    Public ReadOnly Property Lista_Itens As New ObservableCollection(Of Movimento_Item)

    Private Sub Atualiza_Lista()
        Lista_Itens.Clear()
        For Each Item In _Pedido.Controlador_Itens.Lista_Sem_Excluidos.Where(Function(I) I.Linha_Banco_Dados.Saldo > 0)
            Lista_Itens.Add(Item)
        Next
    End Sub

    ''' <summary>Refuses a line that cannot be split (none, or nothing left of it to deliver); the line accepted is the one Entrega_Parcial delivers.</summary>
    Public Sub Validar_Dividir_Linha(Item As Movimento_Item)
        If Item Is Nothing Then Throw New Campo_Obrigatorio_Branco("Item", "Uma linha deve ser selecionada.")
        If Item.Linha_Banco_Dados.Saldo <= 0 Then Throw New Campo_Incorreto("Item", "Este item já foi entregue.")
        _Item_Dividir = Item
    End Sub

    ''' <summary>
    ''' Delivers Quantidade of the line accepted by Validar_Dividir_Linha (less than its balance Saldo) in a new
    ''' sale, written, and lowers the line's balance; returns the new sale's key.
    ''' </summary>
    Public Function Entrega_Parcial(Quantidade As Decimal, Saldo As Decimal) As Integer
        If _Item_Dividir Is Nothing Then Throw New Campo_Obrigatorio_Branco("Item", "Uma linha deve ser selecionada.")
        If Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "O campo 'Quantidade' deve ser preenchido.")
        If Quantidade >= Saldo Then Throw New Campo_Incorreto("Quantidade", "O campo 'Quantidade' deve ser menor que o saldo deste produto.")
        Dim Ordem = Entregar(New Dictionary(Of Movimento_Item, Decimal) From {{_Item_Dividir, Quantidade}})
        _Item_Dividir = Nothing
        Return Ordem
    End Function

    ''' <summary>Delivers the balance of every line in a new sale, written; returns the new sale's key.</summary>
    Public Function Confirmar_Saida() As Task(Of Integer)
        If Lista_Itens.Count = 0 Then Throw New Campo_Incorreto("Item", "Todos os itens deste pedido de venda já foram entregues.")
        Return Task.FromResult(Entregar(Lista_Itens.ToDictionary(Function(I) I, Function(I) I.Linha_Banco_Dados.Saldo)))
    End Function

    Private Function Entregar(Quantidades As Dictionary(Of Movimento_Item, Decimal)) As Integer
        Dim Ordem_Operacao = CInt(If(Detalhe_Operacao.Valor_Salvar, 0))
        If Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "Informe a operação da saída.")

        Dim Venda As New Classe_Movimento_Saida_Tela_Saida
        Venda.Nova_Linha()
        Venda.Linha.Ordem_Filial = _Pedido.Linha.Ordem_Filial
        If _Pedido.Linha.Ordem_Cli_For <> 0 Then Venda.Inicia_Cli_For(_Pedido.Linha.Ordem_Cli_For)
        If Not Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then Throw New Campo_Incorreto("Operação", "A operação informada não é uma operação de saída.")
        Venda.Linha.Ordem_Tabela_Preco = _Pedido.Linha.Ordem_Tabela_Preco
        Venda.Linha.Ordem_Movimento_Referenciado = _Pedido.Linha.Ordem

        Dim Itens = Quantidades.Keys.ToList()
        Dim Recusados = Venda.Importar_Itens(Itens, Nothing)
        If Recusados.Count > 0 Then Throw Recusados.Values.First()
        Dim Novos = Venda.Controlador_Itens.Lista_Sem_Excluidos
        For i = 0 To Itens.Count - 1
            Novos(i).Quantidade = Quantidades(Itens(i))
            Novos(i).Linha_Banco_Dados.Saldo = 0
        Next
        Venda.Calcula_Campos_Totalizadores(Nothing)
        Gravar(Venda)

        For Each Item In Itens
            Item.Linha_Banco_Dados.Saldo -= Quantidades(Item)
        Next
        If _Pedido.Controlador_Itens.Lista_Sem_Excluidos.Any(Function(I) I.Linha_Banco_Dados.Saldo > 0) Then
            Gravar(_Pedido)
        Else
            _Pedido.Linha.Desefetivado_Estoque = True
            If Not _Pedido.Efetiva_Estoque(True, False).Result Then Throw New Campo_Incorreto("Pedido", "Não foi possível gravar o pedido de venda.")
        End If
        Atualiza_Lista()
        Return Venda.Linha.Ordem
    End Function

    ''' <summary>Writes the movement; the error of the writing, if any, is thrown.</summary>
    Private Shared Sub Gravar(Movimento As Classe_Movimento)
        Dim Erro As Exception = Nothing
        Dim Concluiu As Classe_Movimento.Gravacao_ConcluidaEventHandler = Sub(ex) Erro = ex
        AddHandler Movimento.Gravacao_Concluida, Concluiu
        Try
            Movimento.Gravar_Linha()
        Finally
            RemoveHandler Movimento.Gravacao_Concluida, Concluiu
        End Try
        If Erro IsNot Nothing Then Throw Erro
    End Sub

End Class
