Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The composition of a product of the industry (screen Tela_Industria_Composicao_Produtos): the product chosen
''' (Detalhe_Produto) and its components (Componentes, table Prod_Serv_Composicao) with the units of each that go into
''' one unit of it, priced by the price table chosen. Adicionar_Componente adds the component typed (Detalhe_Componente,
''' Quantidade), Remover_Componente takes one out, Gravar writes them and marks the product composite
''' (Prod_Serv.Ind_Produto_Composto), which the checkout's component entry reads.
''' </summary>
Public Class Classe_Industria_Composicao_Produtos
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Componente As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Componentes As New ObservableCollection(Of Componente_Composicao)

    Public Sub New()
        AddHandler Detalhe_Produto.Valor_SalvarChanged, Sub() Pesquisar()
        AddHandler Detalhe_Componente.Valor_SalvarChanged, Sub() Preco_Unitario = Preco_Tabela(Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Componente))
        AddHandler Componentes.CollectionChanged, Sub() Envia_Propriedade_Alterada("Custo_Total")
    End Sub

    ''' <summary>The cost of one unit of the product: the sum of its components' quantity × price (the "Cálculo de Custo" tab).</summary>
    Public ReadOnly Property Custo_Total As Decimal
        Get
            Return Componentes.Sum(Function(C) C.Preco_Total)
        End Get
    End Property

    Private _Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables the components are priced by.</summary>
    Public ReadOnly Property Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _Tabelas_Preco
        End Get
    End Property

    Private _Ordem_Tabela_Preco As Integer
    ''' <summary>The price table chosen; the components take its prices.</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            If Not SetProperty(_Ordem_Tabela_Preco, value) Then Exit Property
            Dim Digitado = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Componente)
            Dim Precos = Precos_Tabela(Componentes.Select(Function(C) C.Ordem_Prod_Serv_Componente).Concat({Digitado}))
            For Each Componente In Componentes
                Componente.Preco_Unitario = Preco(Precos, Componente.Ordem_Prod_Serv_Componente)
            Next
            Preco_Unitario = Preco(Precos, Digitado)
            Envia_Propriedade_Alterada("Custo_Total")
        End Set
    End Property

    Private _Quantidade As Decimal
    ''' <summary>The units of the component typed that go into one unit of the product.</summary>
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
            Envia_Propriedade_Alterada("Preco_Total")
        End Set
    End Property

    Private _Preco_Unitario As Decimal
    ''' <summary>The price of the component typed in the price table chosen.</summary>
    Public Property Preco_Unitario As Decimal
        Get
            Return _Preco_Unitario
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Unitario, value)
            Envia_Propriedade_Alterada("Preco_Total")
        End Set
    End Property

    Public ReadOnly Property Preco_Total As Decimal
        Get
            Return Quantidade * Preco_Unitario
        End Get
    End Property

    Private _Estoque_Filial_Atual As Decimal
    ''' <summary>The product's stock in the current branch.</summary>
    Public Property Estoque_Filial_Atual As Decimal
        Get
            Return _Estoque_Filial_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Filial_Atual, value)
        End Set
    End Property

    ''' <summary>The prices of the products in the price table chosen, read in one query, by product (those without a price there are missing).</summary>
    Private Function Precos_Tabela(Ordens_Prod_Serv As IEnumerable(Of Integer)) As Dictionary(Of Integer, Decimal)
        Dim Precos As New Dictionary(Of Integer, Decimal)
        Dim Ordens = Ordens_Prod_Serv.Where(Function(O) O <> 0).Distinct().ToList()
        If Ordens.Count = 0 OrElse _Ordem_Tabela_Preco = 0 Then Return Precos
        Dim Tabela = _Ordem_Tabela_Preco
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Lido In Contexto.Set(Of Prod_Serv_Precos)().Where(Function(P) Ordens.Contains(P.Ordem_Prod_Serv) AndAlso P.Ordem_Tabela_Preco = Tabela).
                                 Select(Function(P) New With {P.Ordem_Prod_Serv, P.Preco}).ToList()
                If Not Precos.ContainsKey(Lido.Ordem_Prod_Serv) Then Precos.Add(Lido.Ordem_Prod_Serv, Lido.Preco)
            Next
        End Using
        Return Precos
    End Function

    ''' <summary>The price of the product among those read (Precos_Tabela); 0 when it has none in the table.</summary>
    Private Shared Function Preco(Precos As Dictionary(Of Integer, Decimal), Ordem_Prod_Serv As Integer) As Decimal
        Dim Valor As Decimal
        Return If(Precos.TryGetValue(Ordem_Prod_Serv, Valor), Valor, 0D)
    End Function

    ''' <summary>The price of the product in the price table chosen (0 when it has none there).</summary>
    Private Function Preco_Tabela(Ordem_Prod_Serv As Integer) As Decimal
        Return Preco(Precos_Tabela({Ordem_Prod_Serv}), Ordem_Prod_Serv)
    End Function

    ''' <summary>Reads the components of the product chosen, with their price, and its stock in the current branch.</summary>
    Public Sub Pesquisar()
        Componentes.Clear()
        Dim Produto = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Produto)
        If Produto = 0 Then
            Estoque_Filial_Atual = 0
            Exit Sub
        End If
        Dim Lidos As List(Of Componente_Composicao)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Lidos = (From C In Contexto.Set(Of Prod_Serv_Composicao)().AsNoTracking()
                     Join P In Contexto.Set(Of Prod_Serv)().AsNoTracking() On P.Ordem Equals C.Ordem_Prod_Serv_Componente
                     Where C.Ordem_Prod_Serv = Produto
                     Order By C.Ordem
                     Select New Componente_Composicao With {.Ordem_Prod_Serv_Componente = P.Ordem, .Codigo = P.Codigo, .Nome = P.Nome, .Quantidade = C.Quantidade}).ToList()
        End Using
        Dim Precos = Precos_Tabela(Lidos.Select(Function(L) L.Ordem_Prod_Serv_Componente))
        For Each Lido In Lidos
            Lido.Preco_Unitario = Preco(Precos, Lido.Ordem_Prod_Serv_Componente)
            Componentes.Add(Lido)
        Next
        Estoque_Filial_Atual = Classe_ProdServ_Estoque.Quantidade_Em_Estoque(Produto, Ordem_Filial_Atual())
    End Sub

    ''' <summary>
    ''' Adds the component (its quantity to that of the same component already listed): a product other than the
    ''' composite one, with a quantity above zero. Returns the component listed.
    ''' </summary>
    Public Shared Function Adicionar(Componentes As IList(Of Componente_Composicao), Ordem_Produto As Integer, Componente As Componente_Composicao) As Componente_Composicao
        If Ordem_Produto = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto da composição.")
        If Componente Is Nothing OrElse Componente.Ordem_Prod_Serv_Componente = 0 Then Throw New Campo_Obrigatorio_Branco("Componente", "Informe o componente.")
        If Componente.Ordem_Prod_Serv_Componente = Ordem_Produto Then Throw New Campo_Incorreto("Componente", "O produto não pode ser componente de si mesmo.")
        If Componente.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade do componente.")
        Dim Listado = Componentes.FirstOrDefault(Function(C) C.Ordem_Prod_Serv_Componente = Componente.Ordem_Prod_Serv_Componente)
        If Listado Is Nothing Then
            Componentes.Add(Componente)
            Return Componente
        End If
        Listado.Quantidade += Componente.Quantidade
        Return Listado
    End Function

    ''' <summary>Adds the component typed, then clears the fields for the next.</summary>
    Public Sub Adicionar_Componente()
        Dim Componente As New Componente_Composicao With {.Ordem_Prod_Serv_Componente = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Componente), .Codigo = CStr(Detalhe_Componente.Valor_Chave),
                                                          .Nome = CStr(Detalhe_Componente.Valor_Detalhe), .Quantidade = Quantidade, .Preco_Unitario = Preco_Unitario}
        Adicionar(Componentes, Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Produto), Componente)
        Envia_Propriedade_Alterada("Custo_Total")
        Detalhe_Componente.Inicializar()
        Quantidade = 0
        Preco_Unitario = 0
    End Sub

    Public Sub Remover_Componente(Componente As Componente_Composicao)
        If Componente IsNot Nothing Then Componentes.Remove(Componente)
    End Sub

    ''' <summary>
    ''' Brings the rows written of the product (Gravadas) to the components listed: the quantity of those kept is
    ''' updated; returns the rows to add and those to delete.
    ''' </summary>
    Public Shared Function Sincronizar(Gravadas As IEnumerable(Of Prod_Serv_Composicao), Ordem_Produto As Integer, Componentes As IEnumerable(Of Componente_Composicao)) As Tuple(Of List(Of Prod_Serv_Composicao), List(Of Prod_Serv_Composicao))
        Dim Novas As New List(Of Prod_Serv_Composicao)
        Dim Removidas = Gravadas.Where(Function(G) Not Componentes.Any(Function(C) C.Ordem_Prod_Serv_Componente = G.Ordem_Prod_Serv_Componente)).ToList()
        For Each Componente In Componentes
            Dim Gravada = Gravadas.FirstOrDefault(Function(G) G.Ordem_Prod_Serv_Componente = Componente.Ordem_Prod_Serv_Componente)
            If Gravada Is Nothing Then
                Novas.Add(New Prod_Serv_Composicao With {.Ordem_Prod_Serv = Ordem_Produto, .Ordem_Prod_Serv_Componente = Componente.Ordem_Prod_Serv_Componente, .Quantidade = Componente.Quantidade})
            Else
                Gravada.Quantidade = Componente.Quantidade
            End If
        Next
        Return Tuple.Create(Novas, Removidas)
    End Function

    ''' <summary>Writes the components listed as the product's composition; the product is composite while it has some.</summary>
    Public Sub Gravar()
        Dim Produto = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Produto)
        If Produto = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "Informe o produto da composição.")
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Gravadas = Contexto.Set(Of Prod_Serv_Composicao)().Where(Function(C) C.Ordem_Prod_Serv = Produto).ToList()
            Dim Mudancas = Sincronizar(Gravadas, Produto, Componentes)
            Contexto.Set(Of Prod_Serv_Composicao)().AddRange(Mudancas.Item1)
            Contexto.Set(Of Prod_Serv_Composicao)().RemoveRange(Mudancas.Item2)
            Dim Linha_Produto = Contexto.Set(Of Prod_Serv)().FirstOrDefault(Function(P) P.Ordem = Produto)
            If Linha_Produto IsNot Nothing Then Linha_Produto.Ind_Produto_Composto = Componentes.Count > 0
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
