Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The partial receipt of an effected purchase order: for each of its items the quantity received is
''' typed (or set to the ordered quantity or to zero for all); Confirmar makes a new entry of the
''' operation chosen with the quantities received and, when something is still to come, a new purchase
''' order with the rest; the original order stops counting in the stock.
''' </summary>
Public Class Classe_Movimento_Pedido_Compra_Recebimento_Parcial
    Inherits BindableBase

    ''' <summary>What the quantity buttons set as received in every item.</summary>
    Public Enum Atribuir_Quantidade_Pedido_Compra
        Quantidade_Equivalente
        Quantidade_Zero
    End Enum

    ''' <summary>One item of the order with the quantity received.</summary>
    Public Class Item_Recebimento
        Inherits BindableBase

        Public Property Item As Movimento_Item

        Public ReadOnly Property Linha_Banco_Dados As View_Movimento_Prod_Serv
            Get
                Return Item.Linha_Banco_Dados
            End Get
        End Property

        Public Property Quantidade_Pedido As Decimal

        Private _Quantidade_Recebida As Decimal
        Public Property Quantidade_Recebida As Decimal
            Get
                Return _Quantidade_Recebida
            End Get
            Set(value As Decimal)
                If value < 0 Then value = 0
                If value > Quantidade_Pedido Then value = Quantidade_Pedido
                SetProperty(_Quantidade_Recebida, value)
            End Set
        End Property

        Public ReadOnly Property Quantidade_Restante As Decimal
            Get
                Return Quantidade_Pedido - Quantidade_Recebida
            End Get
        End Property
    End Class

    ''' <summary>The items shown in the grid.</summary>
    Public Class Lista_Itens_Recebimento
        Public ReadOnly Property Pagina_Grid_Visual As New ObservableCollection(Of Item_Recebimento)
    End Class

    Private ReadOnly _Pedido As Classe_Movimento_Entrada_Tela_Entrada

    Public Sub New(Pedido As Classe_Movimento)
        _Pedido = DirectCast(Pedido, Classe_Movimento_Entrada_Tela_Entrada)
        For Each Item In _Pedido.Controlador_Itens.Lista_Sem_Excluidos
            Lista_Itens.Pagina_Grid_Visual.Add(New Item_Recebimento With {.Item = Item, .Quantidade_Pedido = Item.Quantidade, .Quantidade_Recebida = Item.Quantidade})
            AddHandler Lista_Itens.Pagina_Grid_Visual.Last().PropertyChanged, Sub() Envia_Propriedade_Alterada("Tem_Itens_Novo_Pedido")
        Next
    End Sub

    ''' <summary>The entry operation of the new entry.</summary>
    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Itens As New Lista_Itens_Recebimento

    ''' <summary>Whether something is still to come, that is, a new purchase order will be made with the rest.</summary>
    Public ReadOnly Property Tem_Itens_Novo_Pedido As Boolean
        Get
            Return Lista_Itens.Pagina_Grid_Visual.Any(Function(I) I.Quantidade_Restante > 0)
        End Get
    End Property

    ''' <summary>Sets every item as wholly received or as not received.</summary>
    Public Sub Atribuir_Quantidade(Tipo As Atribuir_Quantidade_Pedido_Compra)
        For Each Item In Lista_Itens.Pagina_Grid_Visual
            Item.Quantidade_Recebida = If(Tipo = Atribuir_Quantidade_Pedido_Compra.Quantidade_Equivalente, Item.Quantidade_Pedido, 0D)
        Next
        Envia_Propriedade_Alterada("Tem_Itens_Novo_Pedido")
    End Sub

    ''' <summary>
    ''' Makes the new entry (operation chosen, quantities received) and, when something is still to come,
    ''' the new purchase order (the order's operation, quantities left); both are written and the original
    ''' order's stock is undone. Returns the new order (Nothing when all came) and the new entry.
    ''' </summary>
    Public Function Confirmar() As Tuple(Of Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada, Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada)
        Dim Ordem_Operacao = CInt(If(Detalhe_Operacao.Valor_Salvar, 0))
        If Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "Informe a operação da entrada.")
        Dim Recebidos = Lista_Itens.Pagina_Grid_Visual.Where(Function(I) I.Quantidade_Recebida > 0).ToList()
        If Recebidos.Count = 0 Then Throw New Campo_Incorreto("Quantidade", "Informe a quantidade recebida de ao menos um item.")
        Dim Restantes = Lista_Itens.Pagina_Grid_Visual.Where(Function(I) I.Quantidade_Restante > 0).ToList()

        Dim Nova_Entrada = Copiar(Ordem_Operacao, Recebidos.ToDictionary(Function(I) I.Item, Function(I) I.Quantidade_Recebida))
        Dim Novo_Pedido As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada = Nothing
        If Restantes.Count > 0 Then
            Dim Operacao_Pedido = If(_Pedido.Controlador_Operacoes.Linha Is Nothing, 0, _Pedido.Controlador_Operacoes.Linha.Ordem)
            Novo_Pedido = Copiar(Operacao_Pedido, Restantes.ToDictionary(Function(I) I.Item, Function(I) I.Quantidade_Restante))
        End If
        _Pedido.Linha.Desefetivado_Estoque = True
        _Pedido.Efetiva_Estoque(True, False).Wait()
        Return Tuple.Create(Novo_Pedido, Nova_Entrada)
    End Function

    Private Function Copiar(Ordem_Operacao As Integer, Quantidades As Dictionary(Of Movimento_Item, Decimal)) As Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada
        Dim Retorno = _Pedido.Copia_Entrada(Ordem_Operacao, Quantidades.Keys, True, False, Manter_Estoque_Efetivado:=True)
        If Retorno.Movimento Is Nothing Then Throw New Campo_Incorreto("Pedido", "O pedido de compra não existe mais.")
        Dim Novos = Retorno.Movimento.Controlador_Itens.Lista_Sem_Excluidos
        Dim Origens = Quantidades.Keys.Where(Function(I) Not Retorno.Lista_Itens_Nao_Adicionados.ContainsKey(I)).ToList()
        For i = 0 To Math.Min(Novos.Count, Origens.Count) - 1
            Novos(i).Quantidade = Quantidades(Origens(i))
        Next
        ' As the order was, the copy counts in the stock, each item with its own quantity.
        Classe_Movimento.Marcar_Estoque_Efetivado(Retorno.Movimento.Linha, Retorno.Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
        Retorno.Movimento.Calcula_Campos_Totalizadores(Nothing)
        Retorno.Movimento.Gravar()
        Return Retorno
    End Function

End Class
