Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The delivery (Entrega) or the cancellation of the items of the branch's future-delivery sales (operation
''' Entrega_Futura) still to deliver. Preencher_Historico lists the items of the filters (Controlador_Filtro_Busca) with
''' what was delivered and what is still to deliver; the quantity typed in each (Nova_Entrega) is recorded by Gravar:
''' a delivery adds to what was delivered of the sale's item (its Estoque_Efetivado) and makes an exit movement of
''' the settings' exit operation (Controlador_Movimento_Entrega_VEF); a cancellation makes an entry movement of the
''' settings' entry operation (Controlador_Movimento_Cancelamento_VEF). Either lowers what is still to deliver (the
''' item's Saldo); a sale with nothing left to deliver is concluded, or cancelled when nothing of it was delivered.
''' </summary>
Public Class Classe_Movimento_Prod_Serv_VEF
    Inherits BindableBase

    Private ReadOnly _Entrega As Boolean
    Private _Controlador_Configuracoes As Classe_Movimento_Prod_Serv_VEF_Configuracoes
    Private _Exibindo_Lista_Agrupada As Boolean
    Private _Lista As New ObservableCollection(Of View_Movimento_Prod_Serv_Detalhe_Estoque)
    Private _Lista_Agrupada As New ObservableCollection(Of Produtos_Agrupados_VEF)

    ''' <summary>Entregar: deliveries; else cancellations.</summary>
    Public Sub New(Entregar As Boolean)
        _Entrega = Entregar
        If Entregar Then
            Controlador_Movimento_Entrega_VEF = New Classe_Movimento_Saida_VEF
            Controlador_Movimento_Entrega_VEF.Nova_Linha()
        Else
            Controlador_Movimento_Cancelamento_VEF = New Classe_Movimento_Entrada_VEF
            Controlador_Movimento_Cancelamento_VEF.Nova_Linha()
        End If
    End Sub

    Public ReadOnly Property Entrega As Boolean
        Get
            Return _Entrega
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtro_Busca As New Classe_Movimento_Prod_Serv_VEF_Filtro_Busca

    Public ReadOnly Property Controlador_Configuracoes As Classe_Movimento_Prod_Serv_VEF_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Movimento_Prod_Serv_VEF_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>The last delivery written (a new movement until one is written); Nothing when cancelling.</summary>
    Public ReadOnly Property Controlador_Movimento_Entrega_VEF As Classe_Movimento_Saida_VEF

    ''' <summary>The last cancellation written (a new movement until one is written); Nothing when delivering.</summary>
    Public ReadOnly Property Controlador_Movimento_Cancelamento_VEF As Classe_Movimento_Entrada_VEF

    ''' <summary>The items still to deliver, one per item of each sale.</summary>
    Public Property Lista As ObservableCollection(Of View_Movimento_Prod_Serv_Detalhe_Estoque)
        Get
            Return _Lista
        End Get
        Set(value As ObservableCollection(Of View_Movimento_Prod_Serv_Detalhe_Estoque))
            SetProperty(_Lista, value)
            Envia_Propriedade_Alterada("Lista_Exibida")
        End Set
    End Property

    ''' <summary>The same items, one line per customer and product.</summary>
    Public Property Lista_Agrupada As ObservableCollection(Of Produtos_Agrupados_VEF)
        Get
            Return _Lista_Agrupada
        End Get
        Set(value As ObservableCollection(Of Produtos_Agrupados_VEF))
            SetProperty(_Lista_Agrupada, value)
            Envia_Propriedade_Alterada("Lista_Exibida")
        End Set
    End Property

    Public ReadOnly Property Exibindo_Lista_Agrupada As Boolean
        Get
            Return _Exibindo_Lista_Agrupada
        End Get
    End Property

    ''' <summary>The list the grid shows: Lista_Agrupada while grouped, else Lista.</summary>
    Public ReadOnly Property Lista_Exibida As IEnumerable
        Get
            Return If(_Exibindo_Lista_Agrupada, CType(_Lista_Agrupada, IEnumerable), _Lista)
        End Get
    End Property

#Region "Pesquisa"

    ''' <summary>Lists the items still to deliver of the open future-delivery sales of the branch and the filters.</summary>
    Public Sub Preencher_Historico()
        Dim Filtro = Controlador_Filtro_Busca
        Dim Chave_Cliente = If(Filtro.Detalhe_Cli_For.Valor_Chave, "").ToString().Trim()
        Dim Codigo_Cliente = If(Chave_Cliente = "0", "", Chave_Cliente)
        Dim Sequencia = CInt(If(Filtro.Numero_Sequencia, 0))
        Dim Inicio = If(Filtro.Data_Inicial, Date.MinValue)
        Dim Fim = If(Filtro.Data_Final, Date.MaxValue)
        Dim Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Tipo_VEF = CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Entrega_Futura))
        Dim Concluido = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Concluido))
        Dim Cancelado = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Cancelado))

        Dim Itens As New List(Of View_Movimento_Prod_Serv_Detalhe_Estoque)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Linhas = (From M In Contexto.Set(Of Movimento)().AsNoTracking()
                          Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                          Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem
                          Join I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking() On I.Ordem_Movimento Equals M.Ordem
                          Join C In Contexto.Set(Of Cli_For)() On C.Ordem Equals M.Ordem_Cli_For
                          Where O.Tipo = Tipo_VEF AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                (M.Situacao_VEF Is Nothing OrElse (M.Situacao_VEF <> Concluido AndAlso M.Situacao_VEF <> Cancelado)) AndAlso
                                (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial) AndAlso (Codigo_Cliente = "" OrElse C.Codigo = Codigo_Cliente) AndAlso
                                (Sequencia = 0 OrElse M.Sequencia = Sequencia) AndAlso M.Data >= Inicio AndAlso M.Data <= Fim
                          Order By M.Data, M.Sequencia, I.Numero_Linha
                          Select M, I, C.Nome, C.Complemento).ToList()
            For Each L In Linhas
                Dim Item = Nova_Linha(L.M, L.I, L.Nome, L.Complemento)
                If Item.Qtd_Falta_Entregar > 0 Then Itens.Add(Item)
            Next
        End Using

        _Exibindo_Lista_Agrupada = False
        Lista = New ObservableCollection(Of View_Movimento_Prod_Serv_Detalhe_Estoque)(Itens)
        Lista_Agrupada = New ObservableCollection(Of Produtos_Agrupados_VEF)
        Envia_Propriedade_Alterada("Exibindo_Lista_Agrupada")
    End Sub

    ''' <summary>The line of the screen of an item of a future-delivery sale.</summary>
    Public Shared Function Nova_Linha(Venda As Movimento, Item As View_Movimento_Prod_Serv, Nome_Cliente As String, Complemento As String) As View_Movimento_Prod_Serv_Detalhe_Estoque
        Return New View_Movimento_Prod_Serv_Detalhe_Estoque With {
            .Ordem = Item.Ordem, .Ordem_Movimento = Venda.Ordem, .Sequencia = Venda.Sequencia, .Data_Hora = Venda.Data,
            .Ordem_Cli_For = Venda.Ordem_Cli_For, .Nome_Fornecedor_Cliente = Nome_Cliente, .Complemento = Complemento,
            .Ordem_Prod_Serv = Item.Ordem_Prod_Serv, .Codigo_Prod_Serv = Item.Codigo, .Nome_Prod_Serv = Item.Nome, .Tipo_Prod_Serv = Item.Tipo,
            .Qtde_Fracionada_Casas_Decimais = Item.Qtde_Fracionada_Casas_Decimais,
            .Ordem_Cor = Item.Ordem_Cor, .Codigo_Cor = Item.Codigo_Cor, .Nome_Cor = Item.Nome_Cor,
            .Ordem_Tamanho = Item.Ordem_Tamanho, .Codigo_Tamanho = Item.Codigo_Tamanho, .Nome_Tamanho = Item.Nome_Tamanho,
            .Ordem_Edicao = Item.Ordem_Edicao, .Codigo_Edicao = Item.Codigo_Edicao, .Nome_Edicao = Item.Nome_Edicao,
            .Valor_Un = Item.Preco_Unitario, .Quantidade = Item.Quantidade, .Qtd_Entregue = Item.Estoque_Efetivado,
            .Qtd_Falta_Entregar = Falta_Entregar(Venda.Situacao_VEF, Item)}
    End Function

#End Region

#Region "Regras da entrega"

    ''' <summary>
    ''' What is still to deliver of an item of a sale: its balance (Saldo) once the sale was worked on here (it has a
    ''' situation), else what was sold less what was delivered.
    ''' </summary>
    Public Shared Function Falta_Entregar(Situacao_VEF As String, Item As View_Movimento_Prod_Serv) As Decimal
        If String.IsNullOrEmpty(Situacao_VEF) Then Return Math.Max(0D, Item.Quantidade - Item.Estoque_Efetivado)
        Return Math.Max(0D, Item.Saldo)
    End Function

    ''' <summary>Refuses a quantity below zero or above what is still to deliver of the item.</summary>
    Public Shared Sub Validar_Quantidade(Quantidade As Decimal, Falta As Decimal, Codigo_Prod_Serv As String)
        If Quantidade < 0 Then Throw New Campo_Incorreto("Quantidade", "A quantidade do item " & Codigo_Prod_Serv & " não pode ser negativa.")
        If Quantidade > Falta Then Throw New Campo_Incorreto("Quantidade", "A quantidade do item " & Codigo_Prod_Serv & " é maior que a quantidade que falta entregar (" & Falta & ").")
    End Sub

    ''' <summary>
    ''' Records a quantity delivered (Entrega) or cancelled of an item of a sale whose situation is Situacao_VEF: the
    ''' items of a sale not worked on yet first take as balance what is still to deliver of them (Itens_Venda); the
    ''' item's balance goes down by the quantity and, delivered, what was delivered of it goes up.
    ''' </summary>
    Public Shared Sub Registrar(Situacao_VEF As String, Itens_Venda As IEnumerable(Of View_Movimento_Prod_Serv), Item As View_Movimento_Prod_Serv,
                                Quantidade As Decimal, Entrega As Boolean)
        If String.IsNullOrEmpty(Situacao_VEF) Then
            For Each Outro In Itens_Venda
                Outro.Saldo = Falta_Entregar(Situacao_VEF, Outro)
            Next
        End If
        Validar_Quantidade(Quantidade, Math.Max(0D, Item.Saldo), Item.Codigo)
        Item.Saldo -= Quantidade
        If Entrega Then Item.Estoque_Efetivado += Quantidade
    End Sub

    ''' <summary>
    ''' The situation of a sale after its items were recorded: open while something is still to deliver, else
    ''' concluded, or cancelled when nothing of it was delivered.
    ''' </summary>
    Public Shared Function Situacao_Final(Itens_Venda As IEnumerable(Of View_Movimento_Prod_Serv)) As String
        Dim Situacao = Enumerador.Movimento.Situacao_VEF.Aberto
        If Not Itens_Venda.Any(Function(I) I.Saldo > 0) Then
            Situacao = If(Itens_Venda.Any(Function(I) I.Estoque_Efetivado > 0), Enumerador.Movimento.Situacao_VEF.Concluido, Enumerador.Movimento.Situacao_VEF.Cancelado)
        End If
        Return CStr(Ex_Enumeradores.Ler_Codigo(Situacao))
    End Function

    ''' <summary>
    ''' Undoes on the sale a delivery names (Ordem_Movimento_Referenciado) what Gravar recorded there, the delivery being
    ''' deleted: what each of its items written (Itens, read in Contexto) delivered goes back to the sale's items of its
    ''' product, the last ones first (Distribuir gave to the first ones first), each up to what was delivered of it; their
    ''' balance rises by as much and the sale's situation follows (Situacao_Final). Contexto, which the deletion saves, holds the changes.
    ''' </summary>
    Public Shared Sub Desfazer_Entrega(Contexto As S9DbContext, Entrega As Movimento, Itens As IEnumerable(Of View_Movimento_Prod_Serv))
        Dim Ordem_Venda = If(Entrega.Ordem_Movimento_Referenciado, 0)
        Dim Venda = Contexto.Set(Of Movimento)().Find(Ordem_Venda)
        If Venda Is Nothing Then Exit Sub
        Dim Itens_Venda = Contexto.Set(Of View_Movimento_Prod_Serv)().Where(Function(I) I.Ordem_Movimento = Ordem_Venda AndAlso Not I.Linha_Excluida).OrderBy(Function(I) I.Numero_Linha).ToList()
        For Each Entregue In Itens
            Dim Gravado = Contexto.Entry(Entregue)
            If Gravado.State = Entity.EntityState.Detached OrElse Gravado.State = Entity.EntityState.Added Then Continue For
            Dim Resta = CDec(Gravado.OriginalValues("Quantidade"))
            For Each Item In Itens_Venda.Where(Function(I) If(I.Ordem_Prod_Serv, 0) = If(Entregue.Ordem_Prod_Serv, 0) AndAlso I.Ordem_Cor = Entregue.Ordem_Cor AndAlso
                                                   I.Ordem_Tamanho = Entregue.Ordem_Tamanho AndAlso I.Ordem_Edicao = Entregue.Ordem_Edicao).Reverse()
                Dim Parte = Math.Min(Resta, Item.Estoque_Efetivado)
                Item.Estoque_Efetivado -= Parte
                Item.Saldo += Parte
                Resta -= Parte
            Next
        Next
        Venda.Situacao_VEF = Situacao_Final(Itens_Venda)
    End Sub

    ''' <summary>Shares a quantity among items, the first ones first, each up to what is still to deliver of it.</summary>
    Public Shared Function Distribuir(Quantidade As Decimal, Itens As IEnumerable(Of View_Movimento_Prod_Serv_Detalhe_Estoque)) As Dictionary(Of View_Movimento_Prod_Serv_Detalhe_Estoque, Decimal)
        Dim Partes As New Dictionary(Of View_Movimento_Prod_Serv_Detalhe_Estoque, Decimal)
        Dim Resta = Quantidade
        For Each Item In Itens
            If Resta <= 0 Then Exit For
            Dim Parte = Math.Min(Resta, Item.Qtd_Falta_Entregar)
            If Parte <= 0 Then Continue For
            Partes.Add(Item, Parte)
            Resta -= Parte
        Next
        Return Partes
    End Function

#End Region

#Region "Agrupamento"

    ''' <summary>Shows the items grouped per customer and product, or one by one again; the quantities typed are cleared.</summary>
    Public Sub Inverter_Agrupamento()
        For Each Item In _Lista
            Limpar_Entrega(Item)
        Next
        _Exibindo_Lista_Agrupada = Not _Exibindo_Lista_Agrupada
        If _Exibindo_Lista_Agrupada Then
            Lista_Agrupada = New ObservableCollection(Of Produtos_Agrupados_VEF)(
                From I In _Lista
                Group I By I.Ordem_Cli_For, I.Ordem_Prod_Serv, I.Ordem_Cor, I.Ordem_Tamanho, I.Ordem_Edicao Into Grupo = Group
                Select New Produtos_Agrupados_VEF(Grupo))
        Else
            Lista_Agrupada = New ObservableCollection(Of Produtos_Agrupados_VEF)
        End If
        Envia_Propriedade_Alterada("Exibindo_Lista_Agrupada")
    End Sub

    Private Shared Sub Limpar_Entrega(Item As View_Movimento_Prod_Serv_Detalhe_Estoque)
        Item.Nova_Entrega = 0
        Item.Lista_Utilizados_Lotes.Clear()
        Item.Lista_Utilizados_Series.Clear()
    End Sub

    ''' <summary>Clears the items listed; the last movement written stays for its receipt.</summary>
    Public Sub Limpar_Valores()
        _Exibindo_Lista_Agrupada = False
        Lista = New ObservableCollection(Of View_Movimento_Prod_Serv_Detalhe_Estoque)
        Lista_Agrupada = New ObservableCollection(Of Produtos_Agrupados_VEF)
        Envia_Propriedade_Alterada("Exibindo_Lista_Agrupada")
    End Sub

#End Region

#Region "Gravar"

    ''' <summary>One line of the movement written: the items of the sales it covers with their parts.</summary>
    Private Class Parte_Entrega
        Public Property Modelo As View_Movimento_Prod_Serv_Detalhe_Estoque
        Public Property Quantidade As Decimal
        Public Property Partes As Dictionary(Of View_Movimento_Prod_Serv_Detalhe_Estoque, Decimal)
        Public Property Lotes As List(Of View_Movimento_Prod_Serv_Lote)
        Public Property Series As List(Of View_Movimento_Prod_Serv_Serie)
    End Class

    ''' <summary>
    ''' Records the quantities typed: the sales' items and situations are written, and the movement of the delivery (or
    ''' cancellation), numbered Sequencia (0, or the number of a movement already written: the branch's next number).
    ''' False when nothing was typed, a quantity is more than is still to deliver, the items are of more than one
    ''' customer, the settings name no operation, or the writing failed; Mensagem_Erro then says why.
    ''' </summary>
    Public Function Gravar(Sequencia As Integer) As Boolean
        Mensagem_Erro = Nothing
        Try
            Dim Linhas = Partes_Informadas()
            If Linhas.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade de ao menos um item.")
            Dim Clientes = Linhas.SelectMany(Function(L) L.Partes.Keys).Select(Function(I) I.Ordem_Cli_For).Distinct().ToList()
            If Clientes.Count > 1 Then Throw New Campo_Incorreto("Cliente", "Informe os itens de um cliente por vez.")
            Dim Ordem_Operacao = If(_Entrega, Controlador_Configuracoes.OPERACAO_PADRAO_SAIDA, Controlador_Configuracoes.OPERACAO_PADRAO_ENTRADA)
            If Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "Informe nas configurações da tela a operação padrão de " & If(_Entrega, "saída.", "entrada."))

            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Ordens_Vendas = Linhas.SelectMany(Function(L) L.Partes.Keys).Select(Function(I) I.Ordem_Movimento).Distinct().ToList()
                Dim Vendas = Contexto.Set(Of Movimento)().Where(Function(M) Ordens_Vendas.Contains(M.Ordem)).ToList()
                Dim Itens_Vendas = Contexto.Set(Of View_Movimento_Prod_Serv)().Where(Function(I) Ordens_Vendas.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida).ToList()
                For Each Venda In Vendas
                    Dim Itens_Venda = Itens_Vendas.Where(Function(I) I.Ordem_Movimento = Venda.Ordem).ToList()
                    Dim Situacao = Venda.Situacao_VEF
                    For Each Parte In Linhas.SelectMany(Function(L) L.Partes).Where(Function(P) P.Key.Ordem_Movimento = Venda.Ordem)
                        Dim Item = Itens_Venda.First(Function(I) I.Ordem = Parte.Key.Ordem)
                        Registrar(Situacao, Itens_Venda, Item, Parte.Value, _Entrega)
                        Situacao = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Situacao_VEF.Aberto))
                    Next
                    Venda.Situacao_VEF = Situacao_Final(Itens_Venda)
                Next

                Gravar_Movimento(Sequencia, Ordem_Operacao, Clientes(0), Vendas, Linhas)
                Contexto.SaveChanges()

                For Each Item In Linhas.SelectMany(Function(L) L.Partes.Keys)
                    Dim Gravado = Itens_Vendas.First(Function(I) I.Ordem = Item.Ordem)
                    Item.Qtd_Entregue = Gravado.Estoque_Efetivado
                    Item.Qtd_Falta_Entregar = Math.Max(0D, Gravado.Saldo)
                    Limpar_Entrega(Item)
                Next
                For Each Grupo In _Lista_Agrupada
                    Grupo.Nova_Entrega = 0
                    Grupo.Lista_Utilizados_Lotes.Clear()
                    Grupo.Lista_Utilizados_Series.Clear()
                    Grupo.Atualizar_Quantidades()
                Next
            End Using
            Return True
        Catch ex As Exception
            Mensagem_Erro = ex.GetBaseException().Message
            Return False
        End Try
    End Function

    ''' <summary>Why the last Gravar refused or failed (Nothing when it wrote).</summary>
    Public Property Mensagem_Erro As String

    ''' <summary>The lines typed: each item, or each group shared among its items, with a quantity.</summary>
    Private Function Partes_Informadas() As List(Of Parte_Entrega)
        If _Exibindo_Lista_Agrupada Then
            Return (From G In _Lista_Agrupada Where G.Nova_Entrega <> 0
                    Select Nova_Parte(G.Itens(0), G.Nova_Entrega, G.Qtd_Falta_Entregar, Distribuir(G.Nova_Entrega, G.Itens), G.Lista_Utilizados_Lotes, G.Lista_Utilizados_Series)).ToList()
        End If
        Return (From I In _Lista Where I.Nova_Entrega <> 0
                Select Nova_Parte(I, I.Nova_Entrega, I.Qtd_Falta_Entregar, New Dictionary(Of View_Movimento_Prod_Serv_Detalhe_Estoque, Decimal) From {{I, I.Nova_Entrega}},
                                  I.Lista_Utilizados_Lotes, I.Lista_Utilizados_Series)).ToList()
    End Function

    Private Shared Function Nova_Parte(Modelo As View_Movimento_Prod_Serv_Detalhe_Estoque, Quantidade As Decimal, Falta As Decimal,
                                       Partes As Dictionary(Of View_Movimento_Prod_Serv_Detalhe_Estoque, Decimal),
                                       Lotes As List(Of View_Movimento_Prod_Serv_Lote), Series As List(Of View_Movimento_Prod_Serv_Serie)) As Parte_Entrega
        Validar_Quantidade(Quantidade, Falta, Modelo.Codigo_Prod_Serv)
        Return New Parte_Entrega With {.Modelo = Modelo, .Quantidade = Quantidade, .Partes = Partes, .Lotes = Lotes.ToList(), .Series = Series.ToList()}
    End Function

    ''' <summary>
    ''' Writes the movement of the delivery (exit) or cancellation (entry) of the operation given, made out to the
    ''' customer, that names the sale when it covers only one; its items do not count in the stock again (the sale's
    ''' items hold what was delivered).
    ''' </summary>
    Private Sub Gravar_Movimento(Sequencia As Integer, Ordem_Operacao As Integer, Ordem_Cli_For As Integer, Vendas As List(Of Movimento), Linhas As List(Of Parte_Entrega))
        Dim Controlador As Classe_Movimento = If(_Entrega, CType(Controlador_Movimento_Entrega_VEF, Classe_Movimento), Controlador_Movimento_Cancelamento_VEF)
        ' Each writing is a new movement; a number already given to a written one is not used again.
        If Controlador.Linha IsNot Nothing AndAlso Controlador.Linha.Ordem <> 0 Then Sequencia = 0
        Controlador.Nova_Linha()
        If Not Controlador.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then
            Throw New Campo_Incorreto("Operação", "A operação padrão das configurações não é uma operação de " & Controlador.Entrada_Saida_Minusculo & ".")
        End If
        Dim Filial = Controlador.Linha.Ordem_Filial
        If Sequencia = 0 Then
            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Sequencia = Classe_Movimento.Proxima_Sequencia(Contexto.Set(Of Movimento)(), Filial)
            End Using
        End If
        With Controlador.Linha
            .Sequencia = Sequencia
            .Ordem_Cli_For = Ordem_Cli_For
            .Efetivado_Estoque = False
            .Ordem_Movimento_Referenciado = If(Vendas.Count = 1, Vendas(0).Ordem, CType(Nothing, Integer?))
            .Observacao = If(_Entrega, "Entrega", "Cancelamento") & " de venda para entrega futura: " & String.Join(", ", Vendas.Select(Function(V) V.Sequencia))
        End With
        For Each Linha In Linhas
            Dim Item = Controlador.Controlador_Itens.Instanciar_Linha()
            With Item.Linha_Banco_Dados
                .Ordem_Prod_Serv = Linha.Modelo.Ordem_Prod_Serv
                .Codigo = Linha.Modelo.Codigo_Prod_Serv
                .Nome = Linha.Modelo.Nome_Prod_Serv
                .Tipo = Linha.Modelo.Tipo_Prod_Serv
                .Qtde_Fracionada_Casas_Decimais = CInt(Linha.Modelo.Qtde_Fracionada_Casas_Decimais)
                .Ordem_Cor = Linha.Modelo.Ordem_Cor
                .Ordem_Tamanho = Linha.Modelo.Ordem_Tamanho
                .Ordem_Edicao = If(Linha.Modelo.Ordem_Edicao, 0)
                .Estoque_Efetivado = 0
                .NView_Movimento_Prod_Serv_Lote = Linha.Lotes
                .NView_Movimento_Prod_Serv_Serie = Linha.Series
            End With
            Item.Quantidade = Linha.Quantidade
            Item.Preco_Unitario = Linha.Modelo.Valor_Un
            Controlador.Controlador_Itens.Lista_Adiciona_Linha(Item)
        Next
        Controlador.Calcula_Campos_Totalizadores(Nothing)
        Controlador.Gravar()
    End Sub

#End Region

End Class
