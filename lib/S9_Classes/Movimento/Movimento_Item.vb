Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' One item (product or service) of a movement: its row (Linha_Banco_Dados) and the rules of its
''' values. The total without discount is quantity times unit price; the discount is kept as a
''' percentage and as a value, each following the other; the total with discount is the first less
''' the discount. Values are rounded to cents.
''' </summary>
Public Class Movimento_Item
    Inherits BindableBase

    Private _Linha_Banco_Dados As View_Movimento_Prod_Serv
    Private _Editando As Boolean
    Private _Alterou_Preco As Boolean
    Private _Preco_Unitario_Original As Decimal
    Private _Quantidade_Anterior As Decimal
    Private _Qtde_Estoque As Decimal
    Private _Data_Validade_Lote As Date?
    Private _Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Comissionado As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Tecnico1 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Tecnico2 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Controlador_Prod_Serv As Classe_ProdServ
    Private _Controlador_Movimento_Item_Serie As Classe_Movimento_Item_Serie
    Private _Controlador_Movimento_Item_Lote As Classe_Movimento_Item_Lote
    Private _Controlador_Prod_Serv_Exportacao As Classe_Movimento_Prod_Serv_Exportacao
    Private _Detalhe_CFOP_Prod_NF As Detalhes_Sub_Tabela(Of CFOP)
    Private _Detalhe_CFOP_Serv_NF As Detalhes_Sub_Tabela(Of CFOP)

    Public Sub New()
        Me.New(New View_Movimento_Prod_Serv)
    End Sub

    Protected Sub New(Linha As View_Movimento_Prod_Serv)
        _Linha_Banco_Dados = Linha
    End Sub

    ''' <summary>A new item for the items of a movement (Controlador_Movimento_Item).</summary>
    Public Sub New(Controlador_Movimento_Item As Classe_Movimento_Item)
        Me.New(New View_Movimento_Prod_Serv)
        Me.Controlador_Movimento_Item = Controlador_Movimento_Item
    End Sub

    ''' <summary>The items of the movement the item belongs to.</summary>
    Public Property Controlador_Movimento_Item As Classe_Movimento_Item

    Public Property Linha_Banco_Dados As View_Movimento_Prod_Serv
        Get
            Return _Linha_Banco_Dados
        End Get
        Set(value As View_Movimento_Prod_Serv)
            _Linha_Banco_Dados = value
            Envia_Propriedade_Alterada("")
        End Set
    End Property

    Public ReadOnly Property Ordem As Integer
        Get
            Return _Linha_Banco_Dados.Ordem
        End Get
    End Property

    Public ReadOnly Property Codigo As String
        Get
            Return _Linha_Banco_Dados.Codigo
        End Get
    End Property

    ''' <summary>True while the item is being edited (it is already in the list).</summary>
    Public Property Editando As Boolean
        Get
            Return _Editando
        End Get
        Set(value As Boolean)
            SetProperty(_Editando, value)
        End Set
    End Property

#Region "Valores"
    Public Property Quantidade As Decimal
        Get
            Return _Linha_Banco_Dados.Quantidade
        End Get
        Set(value As Decimal)
            If _Linha_Banco_Dados.Quantidade = value Then Exit Property
            _Linha_Banco_Dados.Quantidade = value
            Recalcular_Totais()
            Envia_Propriedade_Alterada("Quantidade")
        End Set
    End Property

    ''' <summary>Quantity shown in the item's field; the same value as Quantidade.</summary>
    Public Property Quantidade_Itens As Decimal
        Get
            Return Quantidade
        End Get
        Set(value As Decimal)
            Quantidade = value
            Envia_Propriedade_Alterada("Quantidade_Itens")
        End Set
    End Property

    Public Property Preco_Unitario As Decimal
        Get
            Return _Linha_Banco_Dados.Preco_Unitario
        End Get
        Set(value As Decimal)
            If _Linha_Banco_Dados.Preco_Unitario = value Then Exit Property
            _Linha_Banco_Dados.Preco_Unitario = value
            Recalcular_Totais()
            Envia_Propriedade_Alterada("Preco_Unitario")
        End Set
    End Property

    ''' <summary>
    ''' Discount as a percentage of the total without discount; setting it sets the discount value.
    ''' </summary>
    Public Property Desconto_Percentual As Decimal
        Get
            Return _Linha_Banco_Dados.Desconto_Percentual
        End Get
        Set(value As Decimal)
            _Linha_Banco_Dados.Desconto_Percentual = value
            _Linha_Banco_Dados.Desconto_Valor = Math.Round(Preco_Total_Sem_Desconto * value / 100D, 2, MidpointRounding.AwayFromZero)
            Atualiza_Total_Com_Desconto()
        End Set
    End Property

    ''' <summary>
    ''' Discount as a value; setting it sets the percentage it is of the total without discount.
    ''' </summary>
    Public Property Desconto_Valor As Decimal
        Get
            Return _Linha_Banco_Dados.Desconto_Valor
        End Get
        Set(value As Decimal)
            _Linha_Banco_Dados.Desconto_Valor = value
            Dim Total = Preco_Total_Sem_Desconto
            _Linha_Banco_Dados.Desconto_Percentual = If(Total = 0, 0D, Math.Round(value * 100D / Total, 4, MidpointRounding.AwayFromZero))
            Atualiza_Total_Com_Desconto()
        End Set
    End Property

    Public ReadOnly Property Preco_Total_Sem_Desconto As Decimal
        Get
            Return Math.Round(Quantidade * Preco_Unitario, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property Preco_Total_Com_Desconto As Decimal
        Get
            Return _Linha_Banco_Dados.Preco_Total_Com_Desconto
        End Get
    End Property

    ''' <summary>The price the item had when it was entered (the floor of a price change).</summary>
    Public Property Preco_Unitario_Original As Decimal
        Get
            Return _Preco_Unitario_Original
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Unitario_Original, value)
        End Set
    End Property

    ''' <summary>Set when the user changed the unit price by hand (quantity price ranges then no longer apply).</summary>
    Public Property Alterou_Preco As Boolean
        Get
            Return _Alterou_Preco
        End Get
        Set(value As Boolean)
            SetProperty(_Alterou_Preco, value)
        End Set
    End Property

    ''' <summary>The quantity before the current edit.</summary>
    Public Property Quantidade_Anterior As Decimal
        Get
            Return _Quantidade_Anterior
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Anterior, value)
        End Set
    End Property

    Public Property Qtde_Estoque As Decimal
        Get
            Return _Qtde_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Estoque, value)
        End Set
    End Property

    Public Property Data_Validade_Lote As Date?
        Get
            Return _Data_Validade_Lote
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade_Lote, value)
        End Set
    End Property

    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Linha_Banco_Dados.Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            _Linha_Banco_Dados.Ordem_Tabela_Preco = value
            Envia_Propriedade_Alterada("Ordem_Tabela_Preco")
        End Set
    End Property

    ''' <summary>The price table of the item.</summary>
    Public ReadOnly Property Tabela_Preco As Integer
        Get
            Return _Linha_Banco_Dados.Ordem_Tabela_Preco
        End Get
    End Property

    ''' <summary>
    ''' The quantity that, at the unit price, makes the total informed, with the decimal places the
    ''' product allows for fractional quantities.
    ''' </summary>
    Public Function Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(Preco_Unitario As Decimal, Preco_Total As Decimal) As Decimal
        If Preco_Unitario = 0 Then Return 0
        Return Math.Round(Preco_Total / Preco_Unitario, Math.Max(_Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais, 0), MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Keeps the discount percentage after a change of quantity or price and stores the totals.
    ''' </summary>
    Private Sub Recalcular_Totais()
        _Linha_Banco_Dados.Preco_Total = Preco_Total_Sem_Desconto
        Desconto_Percentual = _Linha_Banco_Dados.Desconto_Percentual
    End Sub

    Private Sub Atualiza_Total_Com_Desconto()
        _Linha_Banco_Dados.Preco_Total = Preco_Total_Sem_Desconto
        _Linha_Banco_Dados.Preco_Total_Com_Desconto = Preco_Total_Sem_Desconto - _Linha_Banco_Dados.Desconto_Valor
        Envia_Propriedade_Alterada("Desconto_Percentual")
        Envia_Propriedade_Alterada("Desconto_Valor")
        Envia_Propriedade_Alterada("Preco_Total_Sem_Desconto")
        Envia_Propriedade_Alterada("Preco_Total_Com_Desconto")
    End Sub
#End Region

#Region "Produto e CFOP"
    ''' <summary>The product or service of the item (Linha_Banco_Dados.Ordem_Prod_Serv), read on first use.</summary>
    Public ReadOnly Property Controlador_Prod_Serv As Classe_ProdServ
        Get
            If _Controlador_Prod_Serv Is Nothing Then
                _Controlador_Prod_Serv = New Classe_ProdServ
                If _Linha_Banco_Dados.Ordem_Prod_Serv.HasValue Then _Controlador_Prod_Serv.Acha1(_Linha_Banco_Dados.Ordem_Prod_Serv.Value)
            End If
            Return _Controlador_Prod_Serv
        End Get
    End Property

    ''' <summary>
    ''' Makes the product of the code (the product's or its complete grade code) the item's one,
    ''' with its code, name, type (product or service) and origin (an exit's item its discount limit too) and its price in the item's price table
    ''' (as the grade typing finds it; an exit's item takes a running promotion's); False when none has it.
    ''' </summary>
    Public Function Acha_Produto(Codigo As String) As Boolean
        If String.IsNullOrWhiteSpace(Codigo) Then Return False
        Dim Texto = Codigo.Trim
        If Not Controlador_Prod_Serv.Acha1(Function(P) P.Codigo = Texto) Then Return False
        With Controlador_Prod_Serv.Linha
            _Linha_Banco_Dados.Ordem_Prod_Serv = .Ordem
            _Linha_Banco_Dados.Codigo = .Codigo
            _Linha_Banco_Dados.Nome = .Nome
            _Linha_Banco_Dados.Tipo = .Tipo
            _Linha_Banco_Dados.Origem_Mercadoria = .Origem
            _Linha_Banco_Dados.Limita_Desconto = .Limita_Desconto AndAlso TypeOf Me Is Movimento_Item_Saida
            _Linha_Banco_Dados.Desconto_Maximo = .Desconto_Maximo
            If _Linha_Banco_Dados.Ordem_Tabela_Preco > 0 Then
                Controlador_Prod_Serv.Buscar_Preco(.Ordem, _Linha_Banco_Dados.Ordem_Tabela_Preco, TypeOf Me Is Movimento_Item_Saida)
                Preco_Unitario = Controlador_Prod_Serv.Controlador_Precos.Preco_Buscado
                Preco_Unitario_Original = Preco_Unitario
                _Linha_Banco_Dados.Utilizou_Preco_Promocional = Controlador_Prod_Serv.Controlador_Precos.Preco_Promocional
            End If
        End With
        Envia_Propriedade_Alterada("Linha_Banco_Dados")
        Return True
    End Function

    ''' <summary>The serial numbers the item moves.</summary>
    Public ReadOnly Property Controlador_Movimento_Item_Serie As Classe_Movimento_Item_Serie
        Get
            If _Controlador_Movimento_Item_Serie Is Nothing Then _Controlador_Movimento_Item_Serie = New Classe_Movimento_Item_Serie(Me)
            Return _Controlador_Movimento_Item_Serie
        End Get
    End Property

    ''' <summary>The lots the item moves.</summary>
    Public ReadOnly Property Controlador_Movimento_Item_Lote As Classe_Movimento_Item_Lote
        Get
            If _Controlador_Movimento_Item_Lote Is Nothing Then _Controlador_Movimento_Item_Lote = New Classe_Movimento_Item_Lote(Me)
            Return _Controlador_Movimento_Item_Lote
        End Get
    End Property

    Private _Controlador_Prod_Serv_DI As Classe_Movimento_Prod_Serv_DI

    ''' <summary>The import declarations of the item; Nothing until Inicializa_DI reads them.</summary>
    Public ReadOnly Property Controlador_Prod_Serv_DI As Classe_Movimento_Prod_Serv_DI
        Get
            Return _Controlador_Prod_Serv_DI
        End Get
    End Property

    ''' <summary>Reads the item's import declarations (once) and starts a new one.</summary>
    Public Sub Inicializa_DI()
        If _Controlador_Prod_Serv_DI IsNot Nothing Then Exit Sub
        _Controlador_Prod_Serv_DI = New Classe_Movimento_Prod_Serv_DI(Me)
        _Controlador_Prod_Serv_DI.Pesquisar_Item()
        _Controlador_Prod_Serv_DI.Nova_Linha()
        Envia_Propriedade_Alterada("Controlador_Prod_Serv_DI")
    End Sub

    ''' <summary>The export data of the item, set by the export information panel on first use.</summary>
    Public Property Controlador_Prod_Serv_Exportacao As Classe_Movimento_Prod_Serv_Exportacao
        Get
            Return _Controlador_Prod_Serv_Exportacao
        End Get
        Set(value As Classe_Movimento_Prod_Serv_Exportacao)
            _Controlador_Prod_Serv_Exportacao = value
        End Set
    End Property

    ''' <summary>The item's CFOP on notes, for a product (Linha_Banco_Dados.Ordem_CFOP_Prod_NF, its code and name).</summary>
    Public ReadOnly Property Detalhe_CFOP_Prod_NF As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Prod_NF Is Nothing Then
                _Detalhe_CFOP_Prod_NF = Criar_Detalhe_CFOP(_Linha_Banco_Dados.Ordem_CFOP_Prod_NF, Sub(Ordem) _Linha_Banco_Dados.Ordem_CFOP_Prod_NF = Ordem,
                                                           Sub(Codigo, Nome)
                                                               _Linha_Banco_Dados.Codigo_CFOP_Prod_NF = Codigo
                                                               _Linha_Banco_Dados.Nome_CFOP_Prod_NF = Nome
                                                               _Linha_Banco_Dados.CFOP_NF = Codigo
                                                           End Sub)
            End If
            Return _Detalhe_CFOP_Prod_NF
        End Get
    End Property

    ''' <summary>The item's CFOP on notes, for a service (Linha_Banco_Dados.Ordem_CFOP_Serv_NF, its code and name).</summary>
    Public ReadOnly Property Detalhe_CFOP_Serv_NF As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Serv_NF Is Nothing Then
                _Detalhe_CFOP_Serv_NF = Criar_Detalhe_CFOP(_Linha_Banco_Dados.Ordem_CFOP_Serv_NF, Sub(Ordem) _Linha_Banco_Dados.Ordem_CFOP_Serv_NF = Ordem,
                                                           Sub(Codigo, Nome)
                                                               _Linha_Banco_Dados.Codigo_CFOP_Serv_NF = Codigo
                                                               _Linha_Banco_Dados.Nome_CFOP_Serv_NF = Nome
                                                               _Linha_Banco_Dados.CFOP_NF = Codigo
                                                           End Sub)
            End If
            Return _Detalhe_CFOP_Serv_NF
        End Get
    End Property

    ''' <summary>
    ''' The CFOP field of the key Ordem: the key chosen or typed goes to the item (Gravar), and so do the code and name
    ''' of the CFOP found (Gravar_Codigo) once they are shown, typed or picked.
    ''' </summary>
    Private Shared Function Criar_Detalhe_CFOP(Ordem As Integer, Gravar As Action(Of Integer), Gravar_Codigo As Action(Of String, String)) As Detalhes_Sub_Tabela(Of CFOP)
        Dim Detalhe As New Detalhes_Sub_Tabela(Of CFOP)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) Not C.Inativo)
        If Ordem <> 0 Then Detalhe.Valor_Salvar = Ordem
        AddHandler Detalhe.Valor_SalvarChanged, Sub() Gravar(CInt(If(Detalhe.Valor_Salvar, 0)))
        AddHandler Detalhe.PropertyChanged, Sub(Origem, e)
                                                If e.PropertyName = "Valor_Detalhe" AndAlso Val(If(Detalhe.Valor_Salvar, 0)) <> 0 Then Gravar_Codigo(CStr(Detalhe.Valor_Chave), CStr(Detalhe.Valor_Detalhe))
                                            End Sub
        Return Detalhe
    End Function
#End Region

#Region "Vendedores"
    Private WithEvents _Controlador_Vendedor_1 As Classe_Funcionarios
    Private WithEvents _Controlador_Vendedor_2 As Classe_Funcionarios

    ''' <summary>
    ''' The item's first seller (Linha_Banco_Dados.Ordem_Vendedor), read on first use; the seller
    ''' it reads next (Acha1_Movimento_Ordem), or none (Nova_Linha), becomes the item's.
    ''' </summary>
    Public ReadOnly Property Controlador_Vendedor_1 As Classe_Funcionarios
        Get
            If _Controlador_Vendedor_1 Is Nothing Then _Controlador_Vendedor_1 = Ler_Vendedor(_Linha_Banco_Dados.Ordem_Vendedor)
            Return _Controlador_Vendedor_1
        End Get
    End Property

    ''' <summary>The item's second seller (Linha_Banco_Dados.Ordem_Vendedor2), as Controlador_Vendedor_1.</summary>
    Public ReadOnly Property Controlador_Vendedor_2 As Classe_Funcionarios
        Get
            If _Controlador_Vendedor_2 Is Nothing Then _Controlador_Vendedor_2 = Ler_Vendedor(_Linha_Banco_Dados.Ordem_Vendedor2)
            Return _Controlador_Vendedor_2
        End Get
    End Property

    Private Shared Function Ler_Vendedor(Ordem As Integer) As Classe_Funcionarios
        Dim Controlador As New Classe_Funcionarios
        If Ordem = 0 OrElse Not Controlador.Acha1_Movimento_Ordem(Ordem) Then Controlador.Nova_Linha()
        Return Controlador
    End Function

    Private Sub _Controlador_Vendedor_1_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Controlador_Vendedor_1.PropertyChanged
        If e.PropertyName = "Linha" Then _Linha_Banco_Dados.Ordem_Vendedor = Ordem_De(_Controlador_Vendedor_1.Linha)
    End Sub

    Private Sub _Controlador_Vendedor_2_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Controlador_Vendedor_2.PropertyChanged
        If e.PropertyName = "Linha" Then _Linha_Banco_Dados.Ordem_Vendedor2 = Ordem_De(_Controlador_Vendedor_2.Linha)
    End Sub

    Private Shared Function Ordem_De(Funcionario As Funcionarios) As Integer
        Return If(Funcionario Is Nothing, 0, Funcionario.Ordem)
    End Function

    ''' <summary>First seller of the item (Linha_Banco_Dados.Ordem_Vendedor).</summary>
    Public ReadOnly Property Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor1 Is Nothing Then _Detalhe_Vendedor1 = Criar_Detalhe_Funcionario(Sub(Ordem) _Linha_Banco_Dados.Ordem_Vendedor = Ordem)
            Return _Detalhe_Vendedor1
        End Get
    End Property

    ''' <summary>Second seller of the item (Linha_Banco_Dados.Ordem_Vendedor2).</summary>
    Public ReadOnly Property Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor2 Is Nothing Then _Detalhe_Vendedor2 = Criar_Detalhe_Funcionario(Sub(Ordem) _Linha_Banco_Dados.Ordem_Vendedor2 = Ordem)
            Return _Detalhe_Vendedor2
        End Get
    End Property

    ''' <summary>The commissioned employee of the item (Linha_Banco_Dados.Ordem_Comissionado).</summary>
    Public ReadOnly Property Detalhe_Comissionado As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Comissionado Is Nothing Then _Detalhe_Comissionado = Criar_Detalhe_Funcionario(Sub(Ordem) _Linha_Banco_Dados.Ordem_Comissionado = Ordem)
            Return _Detalhe_Comissionado
        End Get
    End Property

    ''' <summary>First technician of a service item.</summary>
    Public ReadOnly Property Detalhe_Tecnico1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Tecnico1 Is Nothing Then _Detalhe_Tecnico1 = Criar_Detalhe_Funcionario(Nothing)
            Return _Detalhe_Tecnico1
        End Get
    End Property

    ''' <summary>Second technician of a service item.</summary>
    Public ReadOnly Property Detalhe_Tecnico2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Tecnico2 Is Nothing Then _Detalhe_Tecnico2 = Criar_Detalhe_Funcionario(Nothing)
            Return _Detalhe_Tecnico2
        End Get
    End Property

    ''' <summary>
    ''' An employee code field whose chosen employee (Ordem) is stored in the item's row by Gravar.
    ''' </summary>
    Private Function Criar_Detalhe_Funcionario(Gravar As Action(Of Integer)) As Detalhes_Sub_Tabela(Of Funcionarios)
        Dim Detalhe As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
        If Gravar IsNot Nothing Then
            AddHandler Detalhe.Valor_SalvarChanged, Sub() Gravar(CInt(If(Detalhe.Valor_Salvar, 0)))
        End If
        Return Detalhe
    End Function
#End Region

#Region "Classe de imposto"
    ''' <summary>
    ''' The operation of the product's tax class (of exits or entries, as the operation is) that applies to the operation
    ''' and the state of the customer or supplier; refused (Imposto_Nao_Encontrado) when the product has no such class or
    ''' the class has no such operation for the state. Simples_Nacional: the other party is in the Simples Nacional (its
    ''' CSOSN codes apply).
    ''' </summary>
    Public Function Verifica_Classe_Imposto(Estado As String, Operacao As Operacoes, Simples_Nacional As Boolean) As View_Classe_Imposto_Operacao
        If Operacao Is Nothing OrElse Operacao.Ordem = 0 Then Throw New Exception("Informe a operação para verificar a classe de imposto do produto.")
        Dim Produto = Controlador_Prod_Serv.Linha
        If Produto Is Nothing Then Throw New Exception("Informe o produto para verificar a sua classe de imposto.")
        Dim Entrada = Operacao.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada
        Dim Ordem_Classe = If(Entrada, Produto.Ordem_Classe_Imposto_Entrada, Produto.Ordem_Classe_Imposto_Saida)
        If Ordem_Classe = 0 Then Throw New S9_Excecao.Excecoes.Movimento.Imposto_Nao_Encontrado("O produto " & Produto.Codigo & " não tem classe de imposto de " & If(Entrada, "entrada", "saída") & ".")
        Dim UF = If(Estado, "").Trim().ToUpperInvariant()
        Dim Ordem_Operacao = Operacao.Ordem
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Operacoes_Classe = Contexto.Set(Of View_Classe_Imposto_Operacao)().AsNoTracking().Where(Function(O) O.Ordem_Classe_Imposto = Ordem_Classe AndAlso O.Ordem_Operacao = Ordem_Operacao).ToList()
            Dim Achada = Operacoes_Classe.FirstOrDefault(Function(O) Classe_Classe_Imposto_Operacao.Lista_Estados(O.Estados).Contains(UF))
            If Achada Is Nothing Then Throw New S9_Excecao.Excecoes.Movimento.Imposto_Nao_Encontrado("A classe de imposto do produto " & Produto.Codigo & " não tem a operação " & Operacao.Codigo & " para o estado " & UF & ".")
            Return Achada
        End Using
    End Function
#End Region

#Region "Localização"
    Private _Localizacoes As String = ""

    ''' <summary>Where the item's product is kept in the current branch (its locations' names), read by Carregar_Localizacao_Prod_Serv.</summary>
    Public ReadOnly Property Localizacoes As String
        Get
            Return _Localizacoes
        End Get
    End Property

    ''' <summary>Reads the locations of the item's product in the current branch (the product details of the movement show them).</summary>
    Public Sub Carregar_Localizacao_Prod_Serv()
        Dim Produto = _Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Nomes = (From V In Contexto.Set(Of View_Prod_Serv_Localizacoes)()
                         Join L In Contexto.Set(Of Localizacoes)() On V.Ordem_Localizacao Equals L.Ordem
                         Where V.Ordem_Prod_Serv = Produto AndAlso V.Ordem_Filial = Filial
                         Order By L.Nome
                         Select L.Nome).ToList()
            _Localizacoes = String.Join(", ", Nomes)
        End Using
        Envia_Propriedade_Alterada("Localizacoes")
    End Sub
#End Region

#Region "Configurar classe de imposto"
    ''' <summary>
    ''' Gives the item the taxes its product's tax class has for the operation and the state
    ''' (Verifica_Classe_Imposto, which refuses when there are none): the note's CFOP of products and
    ''' of services, the ICMS situation and rate and the IPI situation. A product's ICMS base is its total reduced by the class's
    ''' reduction, and its value the base times the rate (the movement's freight and expenses join the bases as they are shared,
    ''' Configurar_Impostos_Itens); a class that does not calculate the ICMS gives neither base nor rate.
    ''' </summary>
    Public Sub Configura_Classe_Imposto(Estado As String, Operacao As Operacoes)
        Dim Classe = Verifica_Classe_Imposto(Estado, Operacao, False)
        With _Linha_Banco_Dados
            .Ordem_CFOP_Prod_NF = Classe.Ordem_CFOP_Prod_NF
            .Ordem_CFOP_Serv_NF = Classe.Ordem_CFOP_Serv_NF
            .ICMS_CST_CSOSN = Classe.ICMS_CST_CSOSN
            .ICMS_Normal_Percentual = If(Classe.ICMS_Calcula_Norm <> 0, Classe.ICMS_Percentual_Norm, 0D)
            _Parte_Base_ICMS = If(Classe.ICMS_Calcula_Norm <> 0, 1D - Classe.ICMS_Norm_Percentual_Base_Reduzida / 100D, 0D)
            .IPI_CST = Classe.IPI_CST
            If Not Classe_Movimento_Item.E_Servico(Me) Then Configura_ICMS_Normal(.Preco_Total_Com_Desconto)
        End With
    End Sub

    ''' <summary>The part of the value the item's ICMS base keeps (its class's reduction taken out; 0 when the class does not calculate it; of an item read, as its base was written).</summary>
    Friend _Parte_Base_ICMS As Decimal = 1D

    ''' <summary>Gives the item the ICMS base of the value given and its ICMS value: the base times the item's ICMS rate.</summary>
    Friend Sub Configura_ICMS_Normal(Base As Decimal)
        With _Linha_Banco_Dados
            .ICMS_Normal_Base = Math.Round(Base * _Parte_Base_ICMS, 2, MidpointRounding.AwayFromZero)
            .ICMS_Normal_Valor = Math.Round(.ICMS_Normal_Base * .ICMS_Normal_Percentual / 100D, 2, MidpointRounding.AwayFromZero)
        End With
    End Sub
#End Region

#Region "FCI"
    Private _Controlador_Prod_Serv_FCI As Classe_Prod_Serv_FCI

    ''' <summary>The FCI numbers of the item's product (it searches those of the item's product).</summary>
    Public ReadOnly Property Controlador_Prod_Serv_FCI As Classe_Prod_Serv_FCI
        Get
            If _Controlador_Prod_Serv_FCI Is Nothing Then _Controlador_Prod_Serv_FCI = New Classe_Prod_Serv_FCI
            _Controlador_Prod_Serv_FCI.Ordem_Prod_Serv = _Linha_Banco_Dados.Ordem_Prod_Serv
            Return _Controlador_Prod_Serv_FCI
        End Get
    End Property
#End Region

End Class
