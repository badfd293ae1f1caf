Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The items of a movement: the list the screens show (Lista), the item being entered or edited
''' (Linha), the items marked as deleted (kept until the movement is written) and the checks of
''' quantities, prices and discounts. The movement controller (Controlador_Movimento) owns it.
''' </summary>
Public MustInherit Class Classe_Movimento_Item
    Inherits BindableBase

    Private ReadOnly _Lista As New ObservableCollection(Of Movimento_Item)
    Private _Linha As Movimento_Item
    Private _Controlador_Movimento As Classe_Movimento
    Private _Qtde_Original_Itens As Integer

    ' Defaults given to each new item (Inicializa_Padroes_Linha).
    Private _Padrao_Tabela_Preco As Integer
    Private _Padrao_Vendedor_1 As Integer
    Private _Padrao_Vendedor_2 As Integer
    Private _Padrao_Comissionado As Integer
    Private _Padrao_Codigo_Vendedor_1 As String
    Private _Padrao_Nome_Vendedor_1 As String
    Private _Padrao_Codigo_Vendedor_2 As String
    Private _Padrao_Nome_Vendedor_2 As String
    Private _Padrao_Codigo_Comissionado As String

    ''' <summary>Whether any movement has an item of the product or service (it can no longer be removed).</summary>
    Public Shared Function Existe_Movimento_ProdServ(Ordem_Prod_Serv As Integer) As Boolean
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Prod_Serv)().Any(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv)
        End Using
    End Function

    ''' <summary>A new, empty item of the type the movement uses.</summary>
    Public MustOverride Function Instanciar_Linha() As Movimento_Item

    Public Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
        Set(value As Classe_Movimento)
            _Controlador_Movimento = value
        End Set
    End Property

#Region "Listas"
    ''' <summary>Every item of the movement, those marked as deleted included.</summary>
    Public ReadOnly Property Lista As ObservableCollection(Of Movimento_Item)
        Get
            Return _Lista
        End Get
    End Property

    Public ReadOnly Property Lista_Tem_Registros As Boolean
        Get
            Return Lista_Sem_Excluidos.Count > 0
        End Get
    End Property

    Public ReadOnly Property Lista_Sem_Excluidos As List(Of Movimento_Item)
        Get
            Return _Lista.Where(Function(I) Not I.Linha_Banco_Dados.Linha_Excluida).ToList
        End Get
    End Property

    ''' <summary>Every item of the list, as a list of its own.</summary>
    Public ReadOnly Property Lista_Tipo As List(Of Movimento_Item)
        Get
            Return _Lista.ToList
        End Get
    End Property

    ''' <summary>The items not marked as deleted, as a list of its own (the typed item lists shadow it).</summary>
    Public ReadOnly Property Lista_Sem_Excluidos_Tipo As List(Of Movimento_Item)
        Get
            Return Lista_Sem_Excluidos
        End Get
    End Property

    ''' <summary>The products not marked as deleted, as a list of its own (the typed item lists shadow it).</summary>
    Public ReadOnly Property Lista_Produtos_Sem_Excluidos_Tipo As List(Of Movimento_Item)
        Get
            Return Lista_Produtos_Sem_Excluidos
        End Get
    End Property

    Public ReadOnly Property Lista_Produtos As List(Of Movimento_Item)
        Get
            Return _Lista.Where(Function(I) Not E_Servico(I)).ToList
        End Get
    End Property

    Public ReadOnly Property Lista_Servicos As List(Of Movimento_Item)
        Get
            Return _Lista.Where(Function(I) E_Servico(I)).ToList
        End Get
    End Property

    Public ReadOnly Property Lista_Produtos_Sem_Excluidos As List(Of Movimento_Item)
        Get
            Return Lista_Sem_Excluidos.Where(Function(I) Not E_Servico(I)).ToList
        End Get
    End Property

    Public ReadOnly Property Lista_Servicos_Sem_Excluidos As List(Of Movimento_Item)
        Get
            Return Lista_Sem_Excluidos.Where(Function(I) E_Servico(I)).ToList
        End Get
    End Property

    ''' <summary>The number of items the movement had when it was read or written.</summary>
    Public ReadOnly Property Qtde_Original_Itens As Integer
        Get
            Return _Qtde_Original_Itens
        End Get
    End Property

    Protected Friend Shared Function E_Servico(Item As Movimento_Item) As Boolean
        Return Item.Linha_Banco_Dados.Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
    End Function
#End Region

#Region "Linha"
    Public Property Linha As Movimento_Item
        Get
            Return _Linha
        End Get
        Set(value As Movimento_Item)
            _Linha = value
            Envia_Propriedade_Alterada("Linha")
        End Set
    End Property

    ''' <summary>Starts a new item (not yet in the list) with the defaults of the movement.</summary>
    Public Overridable Sub Nova_Linha()
        Dim Item = Instanciar_Linha()
        Aplica_Padroes(Item)
        Linha = Item
    End Sub

    ''' <summary>
    ''' Keeps the price table, sellers and commissioned employee that new items get, and gives them
    ''' to the current item when it is new.
    ''' </summary>
    Public Sub Inicializa_Padroes_Linha(Ordem_Tabela_Preco As Integer,
                                        Optional Ordem_Vendedor_1 As Integer = 0,
                                        Optional Ordem_Vendedor_2 As Integer = 0,
                                        Optional Ordem_Comissionado As Integer = 0,
                                        Optional Codigo_Vendedor_1 As String = "",
                                        Optional Nome_Vendedor_1 As String = "",
                                        Optional Codigo_Vendedor_2 As String = "",
                                        Optional Nome_Vendedor_2 As String = "",
                                        Optional Codigo_Comissionado As String = "",
                                        Optional Nome_Comissionado As String = "")
        _Padrao_Tabela_Preco = Ordem_Tabela_Preco
        _Padrao_Vendedor_1 = Ordem_Vendedor_1
        _Padrao_Vendedor_2 = Ordem_Vendedor_2
        _Padrao_Comissionado = Ordem_Comissionado
        _Padrao_Codigo_Vendedor_1 = Codigo_Vendedor_1
        _Padrao_Nome_Vendedor_1 = Nome_Vendedor_1
        _Padrao_Codigo_Vendedor_2 = Codigo_Vendedor_2
        _Padrao_Nome_Vendedor_2 = Nome_Vendedor_2
        _Padrao_Codigo_Comissionado = Codigo_Comissionado
        If _Linha IsNot Nothing AndAlso Not _Linha.Editando Then Aplica_Padroes(_Linha)
    End Sub

    Private Sub Aplica_Padroes(Item As Movimento_Item)
        With Item.Linha_Banco_Dados
            .Ordem_Tabela_Preco = _Padrao_Tabela_Preco
            .Ordem_Vendedor = _Padrao_Vendedor_1
            .Codigo_Vendedor = _Padrao_Codigo_Vendedor_1
            .Nome_Vendedor = _Padrao_Nome_Vendedor_1
            .Ordem_Vendedor2 = _Padrao_Vendedor_2
            .Codigo_Vendedor2 = _Padrao_Codigo_Vendedor_2
            .Nome_Vendedor2 = _Padrao_Nome_Vendedor_2
            .Ordem_Comissionado = _Padrao_Comissionado
            .Codigo_Comissionado = _Padrao_Codigo_Comissionado
        End With
    End Sub

    ''' <summary>Makes an item of the list the one being edited.</summary>
    Public Sub Edita_Linha(Item As Movimento_Item)
        Item.Editando = True
        Linha = Item
    End Sub

    ''' <summary>Adds the item to the list as its last line.</summary>
    Public Sub Lista_Adiciona_Linha(Item As Movimento_Item)
        Item.Controlador_Movimento_Item = Me
        Item.Linha_Banco_Dados.Numero_Linha = If(_Lista.Count = 0, 0, _Lista.Max(Function(I) I.Linha_Banco_Dados.Numero_Linha)) + 1
        Item.Editando = False
        _Lista.Add(Item)
        Avisar_Lista_Alterada()
    End Sub

    ''' <summary>
    ''' Validates the current item and adds it to the list when it is new; an item being edited is
    ''' already there.
    ''' </summary>
    Public Sub Gravar_Linha()
        Validar_Item(_Linha, True)
        If Not _Lista.Contains(_Linha) Then Lista_Adiciona_Linha(_Linha)
        _Linha.Editando = False
    End Sub

    ''' <summary>
    ''' Removes an item: one never written leaves the list, one already written is marked and
    ''' deleted when the movement is written. The products left share the freight and expenses again,
    ''' and the movement's totals are worked out again (Carregar_Totais_Tela_Movimento).
    ''' </summary>
    Public Sub Marca_Linha_Excluida(Item As Movimento_Item)
        If Item.Linha_Banco_Dados.Ordem = 0 Then
            _Lista.Remove(Item)
        Else
            Item.Linha_Banco_Dados.Linha_Excluida = True
        End If
        If Item Is _Linha Then Linha = Nothing
        Configurar_Impostos_Itens()
        If Controlador_Movimento IsNot Nothing Then Controlador_Movimento.Carregar_Totais_Tela_Movimento()
        Avisar_Lista_Alterada()
    End Sub
#End Region

#Region "Validações"
    ''' <summary>
    ''' Checks an item: a positive quantity, a price that is not negative and a discount within
    ''' 0-100 % and, when the product limits it, within its maximum. Verificar_Quantidade False skips
    ''' the quantity (an item still being entered).
    ''' </summary>
    Public Overridable Sub Validar_Item(Item As Movimento_Item, Optional Verificar_Quantidade As Boolean = True)
        If Item Is Nothing Then Throw New Campo_Obrigatorio_Branco("Código")
        If Verificar_Quantidade AndAlso Item.Quantidade <= 0 Then Throw New Campo_Incorreto("Quantidade", "A quantidade deve ser maior que zero.")
        If Item.Preco_Unitario < 0 Then Throw New Campo_Incorreto("Preço Unitário", "O preço unitário não pode ser negativo.")
        If Item.Desconto_Percentual < 0 OrElse Item.Desconto_Percentual > 100 Then
            Throw New Campo_Incorreto("Desconto", "O desconto deve estar entre 0 e 100%.")
        End If
        If Item.Linha_Banco_Dados.Limita_Desconto AndAlso Item.Desconto_Percentual > Item.Linha_Banco_Dados.Desconto_Maximo Then
            Throw New Campo_Incorreto("Desconto", "O desconto do item " & Item.Linha_Banco_Dados.Codigo & " é superior ao máximo permitido, que é de " & Item.Linha_Banco_Dados.Desconto_Maximo & "%.")
        End If
    End Sub

    Public Sub Validar(Item As Movimento_Item, Verificar_Quantidade As Boolean)
        Validar_Item(Item, Verificar_Quantidade)
    End Sub

    ''' <summary>Checks every item not deleted; the items refused, each with its error.</summary>
    Public Function Validar_Itens() As Dictionary(Of Movimento_Item, Exception)
        Dim Erros As New Dictionary(Of Movimento_Item, Exception)
        For Each Item In Lista_Sem_Excluidos
            Try
                Validar_Item(Item, True)
            Catch ex As Exception
                Erros.Add(Item, ex)
            End Try
        Next
        Return Erros
    End Function

    ''' <summary>
    ''' Checks a discount informed for the whole movement (products, services or both) against the
    ''' items it falls on: an item whose product limits its discount refuses a larger percentage.
    ''' Promotional prices take no further discount: under "Lançar desconto na diferença" the discount falls on the other
    ''' items (the screen leaves the promotional ones out of its base); otherwise it is refused.
    ''' </summary>
    Public Sub Valida_Desconto_Lancado(Tipo As Tipo_Item_Desconto_Acrescimo, Valor As Decimal, Percentual As Decimal, Itens As IEnumerable(Of Movimento_Item))
        If Percentual <= 0 Then Exit Sub
        Dim Nome_Campo = "Desconto Incorreto " & If(Tipo = Tipo_Item_Desconto_Acrescimo.Servico, "Serviço", Tipo.ToString)
        For Each Item In Itens
            If Tipo = Tipo_Item_Desconto_Acrescimo.Produto AndAlso E_Servico(Item) Then Continue For
            If Tipo = Tipo_Item_Desconto_Acrescimo.Servico AndAlso Not E_Servico(Item) Then Continue For
            If Item.Linha_Banco_Dados.Utilizou_Preco_Promocional Then
                If Controlador_Movimento IsNot Nothing AndAlso Controlador_Movimento.Limite_Desconto_Preco_Promocional = Enumerador.Movimento.Desconto_Precos_Promocionais.Lancar_Desconto_Na_Diferenca Then Continue For
                Throw New Campo_Incorreto(Nome_Campo, "O item " & Item.Linha_Banco_Dados.Codigo & " está com preço promocional e não aceita desconto.")
            End If
            If Item.Linha_Banco_Dados.Limita_Desconto AndAlso Percentual > Item.Linha_Banco_Dados.Desconto_Maximo Then
                Throw New Campo_Incorreto(Nome_Campo, "O desconto informado é superior ao máximo permitido para o item " & Item.Linha_Banco_Dados.Codigo & ", que é de " & Item.Linha_Banco_Dados.Desconto_Maximo & "%.")
            End If
        Next
    End Sub
#End Region

#Region "Copiar impostos"
    ''' <summary>Gives every product of the movement the ICMS CST (or CSOSN) given.</summary>
    Public Sub Copiar_CST_ICMS(CST As String)
        For Each Item In Lista_Produtos_Sem_Excluidos
            Item.Linha_Banco_Dados.ICMS_CST_CSOSN = CST
        Next
    End Sub

    ''' <summary>Gives every product of the movement the IPI CST given.</summary>
    Public Sub Copiar_CST_IPI(CST As String)
        For Each Item In Lista_Produtos_Sem_Excluidos
            Item.Linha_Banco_Dados.IPI_CST = CST
        Next
    End Sub

    ''' <summary>Gives every item of the movement the PIS/COFINS CST given.</summary>
    Public Sub Copiar_CST_PIS_COFINS(CST As String)
        For Each Item In Lista_Sem_Excluidos
            Item.Linha_Banco_Dados.PIS_COFINS_CST = CST
        Next
    End Sub

    ''' <summary>Gives every product of the movement the note CFOP given (its Ordem).</summary>
    Public Sub Copiar_CFOP_Prod_NF(Ordem_CFOP As Integer)
        For Each Item In Lista_Produtos_Sem_Excluidos
            Item.Detalhe_CFOP_Prod_NF.Valor_Salvar = Ordem_CFOP
            Item.Linha_Banco_Dados.Ordem_CFOP_Prod_NF = Ordem_CFOP
        Next
    End Sub

    ''' <summary>Gives every service of the movement the note CFOP given (its Ordem).</summary>
    Public Sub Copiar_CFOP_Serv_NF(Ordem_CFOP As Integer)
        For Each Item In Lista_Servicos_Sem_Excluidos
            Item.Detalhe_CFOP_Serv_NF.Valor_Salvar = Ordem_CFOP
            Item.Linha_Banco_Dados.Ordem_CFOP_Serv_NF = Ordem_CFOP
        Next
    End Sub

    ''' <summary>
    ''' Sets the products' ICMS once the movement's freight (with the invoice or paid apart) or accessory expenses changed: each is
    ''' shared among the products in proportion to their totals (Ratear), becomes the product's own
    ''' freight and expenses (the note's vFrete and vOutro) and joins its ICMS base, from which the item's share of the
    ''' movement's discount on the total (Descontos_Itens, as the note gives it) is taken out; the ICMS value is
    ''' the base times the item's ICMS percentage.
    ''' </summary>
    Public Sub Configurar_Impostos_Itens()
        Dim Produtos = Lista_Produtos_Sem_Excluidos
        Dim Movimento = If(Controlador_Movimento Is Nothing, Nothing, Controlador_Movimento.Linha)
        Dim Totais = Produtos.Select(Function(I) I.Preco_Total_Com_Desconto).ToList()
        Dim Fretes = Classe_Movimento_Descontos_Sobre_Itens.Ratear(Totais, If(Movimento Is Nothing, 0D, Movimento.Frete_Valor_Somado + Movimento.Frete_Valor_Separado_Somado))
        Dim Despesas = Classe_Movimento_Descontos_Sobre_Itens.Ratear(Totais, If(Movimento Is Nothing, 0D, Movimento.Despesa_Acessoria))
        Dim Descontos = Classe_Movimento_Descontos_Sobre_Itens.Descontos_Itens(If(Movimento, New Movimento), Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados).ToList())
        For i = 0 To Produtos.Count - 1
            Produtos(i).Linha_Banco_Dados.Frete_Valor = Fretes(i)
            Produtos(i).Linha_Banco_Dados.Despesa_Acessoria = Despesas(i)
            Dim Desconto_Total = Descontos(Produtos(i).Linha_Banco_Dados) - Produtos(i).Linha_Banco_Dados.Desconto_Valor
            Produtos(i).Configura_ICMS_Normal(Totais(i) - Desconto_Total + Fretes(i) + Despesas(i))
        Next
    End Sub
#End Region

#Region "Banco de dados"
    ''' <summary>Reads the items of the movement (Controlador_Movimento.Linha) in line order.</summary>
    Public Sub Pesquisar()
        Pesquisar(_Controlador_Movimento.Linha.Ordem)
    End Sub

    ''' <summary>Tells the screens that the list changed: the items left, products and services, and whether there are any.</summary>
    Private Sub Avisar_Lista_Alterada()
        Envia_Propriedade_Alterada("Lista_Sem_Excluidos")
        Envia_Propriedade_Alterada("Lista_Produtos_Sem_Excluidos")
        Envia_Propriedade_Alterada("Lista_Servicos_Sem_Excluidos")
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Reads the items of the movement of key Ordem_Movimento (a movement chosen in a search) in line order.</summary>
    Public Sub Pesquisar(Ordem_Movimento As Integer)
        Dim Linhas = _Controlador_Movimento.Contexto_Linha.Set(Of View_Movimento_Prod_Serv)().
                        Where(Function(P) P.Ordem_Movimento = Ordem_Movimento).
                        OrderBy(Function(P) P.Numero_Linha).ToList
        ' The items come with their lots and serial numbers (NView_Movimento_Prod_Serv_Lote/_Serie), which the expedition checks.
        Dim Ordens = Linhas.Select(Function(P) P.Ordem).ToList
        _Controlador_Movimento.Contexto_Linha.Set(Of View_Movimento_Prod_Serv_Lote)().Where(Function(L) Ordens.Contains(L.Ordem_Movimento_Prod_Serv)).Load()
        _Controlador_Movimento.Contexto_Linha.Set(Of View_Movimento_Prod_Serv_Serie)().Where(Function(S) Ordens.Contains(S.Ordem_Movimento_Prod_Serv)).Load()
        _Lista.Clear()
        For Each Linha_Item In Linhas
            Dim Item = Instanciar_Linha()
            Item.Linha_Banco_Dados = Linha_Item
            Item.Preco_Unitario_Original = Linha_Item.Preco_Unitario
            _Lista.Add(Item)
        Next
        ' A product read keeps the part of its value its ICMS base was written with (its class's reduction), for Configurar_Impostos_Itens.
        Dim Descontos = Classe_Movimento_Descontos_Sobre_Itens.Descontos_Itens(If(_Controlador_Movimento.Linha, New Movimento), Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados).ToList())
        For Each Item In Lista_Produtos_Sem_Excluidos
            Dim L = Item.Linha_Banco_Dados
            Dim Valor = L.Preco_Total_Com_Desconto - Descontos(L) + L.Desconto_Valor + L.Frete_Valor + L.Despesa_Acessoria
            If Valor <> 0 Then Item._Parte_Base_ICMS = L.ICMS_Normal_Base / Valor
        Next
        _Qtde_Original_Itens = _Lista.Count
        Linha = Nothing
        Avisar_Lista_Alterada()
    End Sub

    ''' <summary>Starts the empty list of a new movement.</summary>
    Public Sub Inicia_Lista_Editavel()
        _Lista.Clear()
        _Qtde_Original_Itens = 0
        Linha = Nothing
        Avisar_Lista_Alterada()
    End Sub

    ''' <summary>
    ''' Puts the items' changes in the movement's row context: new items are added with the movement's
    ''' key, items marked as deleted are removed; the items left are those the movement has as written. The movement
    ''' controller saves the context.
    ''' </summary>
    Friend Sub Preparar_Gravacao(Contexto As S9DbContext, Ordem_Movimento As Integer)
        Dim Conjunto = Contexto.Set(Of View_Movimento_Prod_Serv)()
        Apagar_Lotes_Series_Retirados(Contexto)
        Registrar_Lotes_Series(Contexto, Ordem_Movimento)
        Marcar_Lotes_Series(Contexto)
        For Each Item In _Lista.ToList
            Dim Linha_Item = Item.Linha_Banco_Dados
            If Linha_Item.Linha_Excluida Then
                If Linha_Item.Ordem <> 0 Then
                    If Contexto.Entry(Linha_Item).State = Entity.EntityState.Detached Then Conjunto.Attach(Linha_Item)
                    Conjunto.Remove(Linha_Item)
                End If
                _Lista.Remove(Item)
            Else
                Linha_Item.Ordem_Movimento = Ordem_Movimento
                If Contexto.Entry(Linha_Item).State = Entity.EntityState.Detached Then
                    If Linha_Item.Ordem = 0 Then Conjunto.Add(Linha_Item) Else Conjunto.Attach(Linha_Item) : Contexto.Entry(Linha_Item).State = Entity.EntityState.Modified
                End If
            End If
        Next
        _Qtde_Original_Itens = _Lista.Count
    End Sub

    ''' <summary>
    ''' The written lots and serial numbers taken out of the written items (the lot and serial panels' Remover and Remover
    ''' Todos) are deleted as a deleted item's are, marked first as not counting (Marcar_Lotes_Series: a serial number that
    ''' counted is marked back), so the lot balances and the serial numbers' availability no longer count them.
    ''' </summary>
    Private Sub Apagar_Lotes_Series_Retirados(Contexto As S9DbContext)
        Dim Itens = _Lista.Select(Function(I) I.Linha_Banco_Dados).Where(Function(I) I.Ordem <> 0).ToDictionary(Function(I) I.Ordem)
        Dim Lotes = Contexto.ChangeTracker.Entries(Of View_Movimento_Prod_Serv_Lote)().Where(Function(E) E.State <> EntityState.Deleted).Select(Function(E) E.Entity).
                        Where(Function(L) Itens.ContainsKey(L.Ordem_Movimento_Prod_Serv) AndAlso Not Itens(L.Ordem_Movimento_Prod_Serv).NView_Movimento_Prod_Serv_Lote.Contains(L)).ToList()
        Dim Series = Contexto.ChangeTracker.Entries(Of View_Movimento_Prod_Serv_Serie)().Where(Function(E) E.State <> EntityState.Deleted).Select(Function(E) E.Entity).
                        Where(Function(S) Itens.ContainsKey(S.Ordem_Movimento_Prod_Serv) AndAlso Not Itens(S.Ordem_Movimento_Prod_Serv).NView_Movimento_Prod_Serv_Serie.Contains(S)).ToList()
        Marcar_Lotes_Series(Contexto, {New View_Movimento_Prod_Serv With {.Linha_Excluida = True, .NView_Movimento_Prod_Serv_Lote = Lotes, .NView_Movimento_Prod_Serv_Serie = Series}})
        Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().RemoveRange(Lotes)
        Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().RemoveRange(Series)
    End Sub

    ''' <summary>
    ''' The items' lots and serial numbers take the movement's key and the key of their lot or serial number (Prod_Serv_Lote,
    ''' Prod_Serv_Serie: the product's one of the text typed); on an entry, one the product has not yet is registered first (a
    ''' serial number as available), so the lot and serial searches, the stock and the reports find them.
    ''' </summary>
    Friend Sub Registrar_Lotes_Series(Contexto As S9DbContext, Ordem_Movimento As Integer)
        Dim Entrada = Movimento_De_Entrada
        Dim Lotes As New Dictionary(Of View_Movimento_Prod_Serv_Lote, Prod_Serv_Lote)
        Dim Series As New Dictionary(Of View_Movimento_Prod_Serv_Serie, Prod_Serv_Serie)
        For Each Item In Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados)
            Dim Produto = Item.Ordem_Prod_Serv
            For Each Lote In Item.NView_Movimento_Prod_Serv_Lote.Where(Function(L) L.Ordem_Prod_Serv_Lote = 0)
                Dim Texto = If(Lote.Lote, "").Trim()
                Lotes(Lote) = If(Contexto.Set(Of Prod_Serv_Lote)().FirstOrDefault(Function(L) L.Ordem_Prod_Serv = Produto AndAlso L.Lote = Texto),
                                 If(Entrada, Contexto.Set(Of Prod_Serv_Lote)().Add(New Prod_Serv_Lote With {.Ordem_Prod_Serv = Produto, .Lote = Texto, .Quantidade = Lote.Quantidade_Itens,
                                                                                                       .Data_Fabricacao = Lote.Data_Fabricacao, .Data_Validade = Lote.Data_Validade}), Nothing))
            Next
            For Each Serie In Item.NView_Movimento_Prod_Serv_Serie.Where(Function(S) S.Ordem_Prod_Serv_Serie = 0)
                Dim Texto = If(Serie.Serie, "").Trim()
                Series(Serie) = If(Contexto.Set(Of Prod_Serv_Serie)().FirstOrDefault(Function(S) S.Ordem_Prod_Serv = Produto AndAlso S.Serie = Texto),
                                   If(Entrada, Contexto.Set(Of Prod_Serv_Serie)().Add(New Prod_Serv_Serie With {.Ordem_Prod_Serv = Produto, .Serie = Texto, .Disponivel = True}), Nothing))
            Next
            For Each Lote In Item.NView_Movimento_Prod_Serv_Lote
                Lote.Ordem_Movimento = Ordem_Movimento
            Next
            For Each Serie In Item.NView_Movimento_Prod_Serv_Serie
                Serie.Ordem_Movimento = Ordem_Movimento
            Next
        Next
        If Lotes.Values.Any(Function(L) L IsNot Nothing AndAlso L.Ordem = 0) OrElse Series.Values.Any(Function(S) S IsNot Nothing AndAlso S.Ordem = 0) Then Contexto.SaveChanges()
        For Each Par In Lotes.Where(Function(P) P.Value IsNot Nothing)
            Par.Key.Ordem_Prod_Serv_Lote = Par.Value.Ordem
        Next
        For Each Par In Series.Where(Function(P) P.Value IsNot Nothing)
            Par.Key.Ordem_Prod_Serv_Serie = Par.Value.Ordem
        Next
    End Sub

    ''' <summary>Whether the movement is an entry (Controlador_Movimento.Linha.Entrada_Saida).</summary>
    Private ReadOnly Property Movimento_De_Entrada As Boolean
        Get
            Return Controlador_Movimento IsNot Nothing AndAlso Controlador_Movimento.Linha IsNot Nothing AndAlso
                   Controlador_Movimento.Linha.Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        End Get
    End Property

    ''' <summary>
    ''' The items' lots and serial numbers count in the stock as their item does (Estoque_Efetivado: the lot's quantity, one
    ''' for a serial number; nothing once the item is deleted or its stock undone), so the lot and serial searches and reports
    ''' find them; those the written items have are read first. A serial number whose item starts or stops counting is marked
    ''' as the stock moves (Prod_Serv_Serie.Disponivel): an exit takes it, an entry (a return) makes it available again, and
    ''' undoing either does the opposite. A future-delivery sale's lots and serial numbers leave the stock with its deliveries
    ''' (kind EVF): those each delivery writes count and are taken, the sale's do not (its items count what was delivered of
    ''' them). Itens: the item rows marked (all the movement's by default).
    ''' </summary>
    Friend Sub Marcar_Lotes_Series(Contexto As S9DbContext, Optional Itens As IEnumerable(Of View_Movimento_Prod_Serv) = Nothing)
        Dim Entrada = Movimento_De_Entrada
        Dim Tipo = If(Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Linha Is Nothing, "", Controlador_Movimento.Linha.Tipo_Operacao)
        Dim Entrega_VEF = Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Entrega_VEF))
        Dim Venda_VEF = Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Entrega_Futura))
        Itens = If(Itens, _Lista.Select(Function(I) I.Linha_Banco_Dados)).ToList()
        Dim Gravados = Itens.Select(Function(I) I.Ordem).Where(Function(Ordem) Ordem <> 0).ToList()
        If Gravados.Count > 0 Then
            Contexto.Set(Of View_Movimento_Prod_Serv_Lote)().Where(Function(L) Gravados.Contains(L.Ordem_Movimento_Prod_Serv)).Load()
            Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().Where(Function(S) Gravados.Contains(S.Ordem_Movimento_Prod_Serv)).Load()
        End If
        For Each Item In Itens
            Dim Conta = Not Item.Linha_Excluida AndAlso Item.Estoque_Efetivado <> 0
            Dim Conta_Lotes = If(Entrega_VEF, Not Item.Linha_Excluida, Conta AndAlso Not Venda_VEF)
            For Each Lote In Item.NView_Movimento_Prod_Serv_Lote
                Lote.Estoque_Efetivado = If(Conta_Lotes, Lote.Quantidade_Itens, 0D)
            Next
            For Each Serie In Item.NView_Movimento_Prod_Serv_Serie
                Dim Gravada = Contexto.Entry(Serie)
                Dim Contava = Gravada.State <> Entity.EntityState.Detached AndAlso Gravada.State <> Entity.EntityState.Added AndAlso
                              CDec(Gravada.OriginalValues("Estoque_Efetivado")) <> 0
                Serie.Estoque_Efetivado = If(Conta_Lotes, 1D, 0D)
                If Conta_Lotes = Contava OrElse Serie.Ordem_Prod_Serv_Serie = 0 Then Continue For
                Dim Registrada = Contexto.Set(Of Prod_Serv_Serie)().Find(Serie.Ordem_Prod_Serv_Serie)
                If Registrada IsNot Nothing Then Registrada.Disponivel = (Conta_Lotes = Entrada)
            Next
        Next
    End Sub
#End Region

#Region "Estoque"
    ''' <summary>
    ''' Refuses the movement when a product asks for more than the movement's branch has in stock
    ''' (the items of one product summed; what the movement itself already effected still counts as
    ''' in stock). Services and deleted items are left out.
    ''' </summary>
    Public Sub Validar_Estoque_Itens()
        Dim Ordem_Filial = If(Controlador_Movimento Is Nothing OrElse Controlador_Movimento.Linha Is Nothing, 0, Controlador_Movimento.Linha.Ordem_Filial)
        If Ordem_Filial = 0 AndAlso Ambiente.Filial_Atual.Instancia IsNot Nothing Then Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Dim Mensagem = Mensagem_Sem_Estoque(Lista_Produtos_Sem_Excluidos, Function(Ordem) Classe_ProdServ_Estoque.Quantidade_Em_Estoque(Ordem, Ordem_Filial))
        If Mensagem <> "" Then Throw New Campo_Incorreto("Quantidade", Mensagem)
    End Sub

    ''' <summary>
    ''' The refusal for the first product whose items ask for more than Estoque gives it (the stock
    ''' of a product key) plus what the items already effected; "" when every product has enough.
    ''' </summary>
    Public Shared Function Mensagem_Sem_Estoque(Itens As IEnumerable(Of Movimento_Item), Estoque As Func(Of Integer, Decimal)) As String
        For Each Produto In Itens.Where(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.HasValue).GroupBy(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.Value)
            Dim Pedido = Produto.Sum(Function(I) I.Quantidade)
            Dim Ja_Efetivado = Produto.Sum(Function(I) I.Linha_Banco_Dados.Estoque_Efetivado)
            Dim Disponivel = Estoque(Produto.Key) + Ja_Efetivado
            If Pedido > Disponivel Then
                Dim Item = Produto.First().Linha_Banco_Dados
                Return "O produto " & Item.Codigo & " - " & Item.Nome & " não tem estoque suficiente: há " & Disponivel.ToString("0.####") & " e foram lançados " & Pedido.ToString("0.####") & "."
            End If
        Next
        Return ""
    End Function
#End Region

#Region "Tela de movimento"
    ''' <summary>Set by the screen before writing: of the receipt's kinds only the received one counts as chosen when the financial part is written.</summary>
    Public Property Serializar_Financeiro_Exclusive_Or_Padrao As Boolean

    Private _Tabela_Busca1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Tabelas_Preco)

    ''' <summary>The price table new items get (Inicializa_Padroes_Linha), with its name.</summary>
    Public ReadOnly Property Tabela_Busca1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Tabelas_Preco)
        Get
            If _Tabela_Busca1 Is Nothing Then _Tabela_Busca1 = New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Tabelas_Preco)(S9DbContext.Conexao, "Ordem", "Nome", "Ordem")
            If Not Equals(_Tabela_Busca1.Valor_Salvar, CObj(_Padrao_Tabela_Preco)) Then _Tabela_Busca1.Valor_Salvar = _Padrao_Tabela_Preco
            Return _Tabela_Busca1
        End Get
    End Property

    ''' <summary>The product items not deleted whose stock is not yet effected (Classe_Movimento.Estoque_Det_De_Item).</summary>
    Public ReadOnly Property Lista_Det As List(Of Movimento_Item)
        Get
            Return Lista_Produtos_Sem_Excluidos.Where(Function(I) I.Linha_Banco_Dados.Estoque_Efetivado = 0).ToList()
        End Get
    End Property
    ''' <summary>
    ''' Gives the items entered without sellers or commissioned person the movement's current ones
    ''' (those new items get: Inicializa_Padroes_Linha), so every item's commission goes to someone;
    ''' run after items are imported or the movement's sellers change.
    ''' </summary>
    Public Sub Recalcular_Comissao_Itens()
        For Each Item In Lista_Sem_Excluidos
            With Item.Linha_Banco_Dados
                If .Ordem_Vendedor = 0 AndAlso _Padrao_Vendedor_1 <> 0 Then .Ordem_Vendedor = _Padrao_Vendedor_1 : .Codigo_Vendedor = _Padrao_Codigo_Vendedor_1 : .Nome_Vendedor = _Padrao_Nome_Vendedor_1
                If .Ordem_Vendedor2 = 0 AndAlso _Padrao_Vendedor_2 <> 0 Then .Ordem_Vendedor2 = _Padrao_Vendedor_2 : .Codigo_Vendedor2 = _Padrao_Codigo_Vendedor_2 : .Nome_Vendedor2 = _Padrao_Nome_Vendedor_2
                If .Ordem_Comissionado = 0 AndAlso _Padrao_Comissionado <> 0 Then .Ordem_Comissionado = _Padrao_Comissionado : .Codigo_Comissionado = _Padrao_Codigo_Comissionado
            End With
        Next
    End Sub

#End Region

End Class
