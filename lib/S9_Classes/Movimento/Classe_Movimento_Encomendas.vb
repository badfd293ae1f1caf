Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The customer orders (encomendas): a customer orders a product (colour, size) the branch has to
''' obtain, from a supplier when one is named. The screen binds to this controller: the order's fields
''' are read and written through it (Data, Quantidade, Situacao ...), the product by its code
''' (Consulta_Produto). Gravar_Encomenda writes the order after Validar_Campos_Obrigatorios; the stock
''' on hand may first be offered (Validar_Estoque_Produto): part of it reserved for the order
''' (Reservar) or the whole quantity ordered. The search (Executa_Pesquisa) lists the orders of the
''' filters *_Busca in Lista (View_Encomendas); Consultar_Pedido_Compra_Encomenda makes the purchase
''' order of the order.
''' </summary>
Public Class Classe_Movimento_Encomendas
    Inherits S9Classe_Dados(Of Encomendas)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

#Region "Detalhes"
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Busca As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For_Busca As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor_Busca As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Private _Controlador_Configuracao As Classe_Movimento_Encomendas_Configuracoes
    Public ReadOnly Property Controlador_Configuracao As Classe_Movimento_Encomendas_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Classe_Movimento_Encomendas_Configuracoes
            Return _Controlador_Configuracao
        End Get
    End Property
#End Region

#Region "Campos da encomenda"
    Private _Codigo_Produto As String = ""
    Private _Nome_Produto As String = ""

    Public Property Codigo_Produto As String
        Get
            Return _Codigo_Produto
        End Get
        Set(value As String)
            SetProperty(_Codigo_Produto, If(value, ""))
        End Set
    End Property

    Public Property Nome_Produto As String
        Get
            Return _Nome_Produto
        End Get
        Set(value As String)
            SetProperty(_Nome_Produto, If(value, ""))
        End Set
    End Property

    Public Property Ordem_Cor As Integer
        Get
            Return Linha.Ordem_Cor
        End Get
        Set(value As Integer)
            Linha.Ordem_Cor = value
        End Set
    End Property

    Public Property Ordem_Tamanho As Integer
        Get
            Return Linha.Ordem_Tamanho
        End Get
        Set(value As Integer)
            Linha.Ordem_Tamanho = value
        End Set
    End Property

    Public Property Data As Date?
        Get
            Return Linha.Data
        End Get
        Set(value As Date?)
            Linha.Data = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    Public Property Quantidade As Decimal
        Get
            Return Linha.Quantidade
        End Get
        Set(value As Decimal)
            Linha.Quantidade = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    Public Property Observacao As String
        Get
            Return Linha.Observacao
        End Get
        Set(value As String)
            Linha.Observacao = value
            Envia_Propriedade_Alterada()
            Envia_Propriedade_Alterada("Observacao_Existe")
        End Set
    End Property

    Public ReadOnly Property Observacao_Existe As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(Linha.Observacao)
        End Get
    End Property

    Public Property Data_Pedido_Fornecedor As Date?
        Get
            Return Linha.Data_Pedido_Fornecedor
        End Get
        Set(value As Date?)
            Linha.Data_Pedido_Fornecedor = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>The order's situation (code of Situacao_Encomenda).</summary>
    Public Property Situacao As String
        Get
            Return Linha.Situacao
        End Get
        Set(value As String)
            Linha.Situacao = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    Public ReadOnly Property Lista_Situacao As JaltaRio_Funcoes.Lista_Combo
        Get
            Return JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Situacao_Encomenda)(GetType(Situacao_Encomenda))
        End Get
    End Property

    ''' <summary>Whether the customer was told the product came.</summary>
    Public Property Status As Boolean
        Get
            Return Linha.Cliente_Avisado
        End Get
        Set(value As Boolean)
            Linha.Cliente_Avisado = value
            If value AndAlso Linha.Data_Aviso Is Nothing Then Linha.Data_Aviso = Date.Today
            Envia_Propriedade_Alterada()
            Envia_Propriedade_Alterada("Data_De_Aviso")
        End Set
    End Property

    Public Property Data_De_Aviso As Date?
        Get
            Return Linha.Data_Aviso
        End Get
        Set(value As Date?)
            Linha.Data_Aviso = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>The ways the customer may be told, each kept (Codigo) and shown (Nome) by its name, as the notice report records them.</summary>
    Public ReadOnly Property Tipo_Aviso As List(Of JaltaRio_Funcoes.Enum_Combo) =
        {"Telefone", "E-mail", "SMS", "Pessoalmente"}.Select(Function(T) New JaltaRio_Funcoes.Enum_Combo(T, T, T, Nothing)).ToList()

    Public Property Tipo_De_Aviso As String
        Get
            Return Linha.Tipo_Aviso
        End Get
        Set(value As String)
            Linha.Tipo_Aviso = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>The number of the purchase order the order went into (0: none yet).</summary>
    Public ReadOnly Property Sequencia_Movimento_Pedido As Integer
        Get
            Return Linha.Sequencia_Movimento_Pedido
        End Get
    End Property

    ''' <summary>The customer's deposit on the order, as the screen shows it.</summary>
    Public ReadOnly Property Referencia_Conta_Pagar As String
        Get
            Return If(Linha.Ordem_Credito_Cli_For = 0, "", "Sinal lançado (crédito " & Linha.Ordem_Credito_Cli_For & ")")
        End Get
    End Property

    ''' <summary>Who wrote the order and when ("" for an order not written).</summary>
    Public ReadOnly Property Grava_Nome_Usuario_Data As String
        Get
            If Linha.Ordem = 0 OrElse Linha.Data_Gravacao Is Nothing Then Return ""
            Dim Ordem_Funcionario = Linha.Ordem_Funcionario
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Apelido = Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem_Funcionario).Select(Function(F) F.Apelido).FirstOrDefault()
                Return "por " & If(Apelido, "") & " em " & Linha.Data_Gravacao.Value.ToString("dd/MM/yyyy HH:mm")
            End Using
        End Get
    End Property

    ''' <summary>The suppliers of the product (its register), by name.</summary>
    Public ReadOnly Property Lista_Fornecedores_Nome As List(Of String)
        Get
            If Linha.Ordem_Prod_Serv = 0 Then Return New List(Of String)
            Dim Ordem_Prod_Serv = Linha.Ordem_Prod_Serv
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return (From F In Contexto.Set(Of Prod_Serv_Fornecedores)() Join C In Contexto.Set(Of Cli_For)() On F.Ordem_Cli_For Equals C.Ordem
                        Where F.Ordem_Prod_Serv = Ordem_Prod_Serv Select C.Nome).ToList()
            End Using
        End Get
    End Property

    ''' <summary>Part of the stock on hand is reserved for the order (answer to Validar_Estoque_Produto).</summary>
    Public Property Reservar As Boolean

    ''' <summary>The stock on hand counted for the order (Validar_Estoque_Produto; 0: the whole quantity is to be obtained).</summary>
    Public Property Quantidade_Disponivel As Decimal
#End Region

#Region "Filtros da busca"
    Private _Data_Encomenda_Busca As Date?
    Private _Sequencia_Encomenda_Busca As Integer
    Private _Codigo_Produto_Busca As String = ""
    Private _Nome_Produto_Busca As String = ""

    ''' <summary>The search panel's fields show these filters, also when the panel clears or fills them.</summary>
    Public Property Data_Encomenda_Busca As Date?
        Get
            Return _Data_Encomenda_Busca
        End Get
        Set(value As Date?)
            _Data_Encomenda_Busca = value
            Envia_Propriedade_Alterada()
        End Set
    End Property
    Public Property Sequencia_Encomenda_Busca As Integer
        Get
            Return _Sequencia_Encomenda_Busca
        End Get
        Set(value As Integer)
            _Sequencia_Encomenda_Busca = value
            Envia_Propriedade_Alterada()
        End Set
    End Property
    Public Property Codigo_Produto_Busca As String
        Get
            Return _Codigo_Produto_Busca
        End Get
        Set(value As String)
            ' Another code (or none) drops the product found for the one before.
            If value <> _Codigo_Produto_Busca Then
                Ordem_Produto_Busca = 0 : Ordem_Cor_Busca = 0 : Ordem_Tamanho_Busca = 0
                Nome_Produto_Busca = ""
            End If
            _Codigo_Produto_Busca = value
            Envia_Propriedade_Alterada()
        End Set
    End Property
    Public Property Ordem_Produto_Busca As Integer
    Public Property Nome_Produto_Busca As String
        Get
            Return _Nome_Produto_Busca
        End Get
        Set(value As String)
            _Nome_Produto_Busca = value
            Envia_Propriedade_Alterada()
        End Set
    End Property
    Public Property Ordem_Cor_Busca As Integer
    Public Property Ordem_Tamanho_Busca As Integer
    ''' <summary>The situation searched (a code of Situacao_Encomenda; "" any).</summary>
    Public Property Situacao_Busca As String = ""
    ''' <summary>Only the orders not yet in a purchase order whose quantity the stock reserved for them does not cover.</summary>
    Public Property Somente_Sem_Pedido_Busca As Boolean
#End Region

#Region "Linha"
    ''' <summary>A new order of the current branch, dated today, pending.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Data = Date.Today
        Linha.Situacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
        Reservar = False
        Quantidade_Disponivel = 0
        Carregar_Detalhes()
        If Linha.Ordem_Filial = 0 AndAlso Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Valor_Salvar = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>Reads the order of the key into the screen.</summary>
    Public Sub Pesquisa_Encomenda(Ordem As Integer)
        If Not Acha1(CLng(Ordem), Nothing, True) Then Throw New Campo_Incorreto("Encomenda", "A encomenda não foi encontrada.")
        Reservar = Linha.Reservado
        Quantidade_Disponivel = Linha.Quantidade_Disponivel
        Carregar_Detalhes()
    End Sub

    Private Sub Carregar_Detalhes()
        For Each D In {New KeyValuePair(Of Detalhes_Sub_Tabela, Integer)(Detalhe_Filial, Linha.Ordem_Filial),
                       New KeyValuePair(Of Detalhes_Sub_Tabela, Integer)(Detalhe_Cli_For, Linha.Ordem_Cli_For),
                       New KeyValuePair(Of Detalhes_Sub_Tabela, Integer)(Detalhe_Fornecedor, Linha.Ordem_Fornecedor)}
            If D.Value = 0 Then D.Key.Inicializar() Else D.Key.Valor_Salvar = D.Value
        Next
        Codigo_Produto = ""
        Nome_Produto = ""
        If Linha.Ordem_Prod_Serv <> 0 Then
            Dim Ordem_Prod_Serv = Linha.Ordem_Prod_Serv, Ordem_Cor = Linha.Ordem_Cor, Ordem_Tamanho = Linha.Ordem_Tamanho
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem_Prod_Serv)
                If Produto IsNot Nothing Then
                    Nome_Produto = Produto.Nome
                    Dim Grade = If(Ordem_Cor = 0 AndAlso Ordem_Tamanho = 0, Nothing,
                        Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().FirstOrDefault(Function(G) G.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso G.Ordem_Cor = Ordem_Cor AndAlso G.Ordem_Tamanho = Ordem_Tamanho))
                    Codigo_Produto = If(Grade Is Nothing, Produto.Codigo, Grade.Codigo)
                End If
                Dim Ordem_Pedido = Linha.Ordem_Movimento_Pedido
                Linha.Sequencia_Movimento_Pedido = If(Ordem_Pedido = 0, 0, Contexto.Set(Of Movimento)().Where(Function(M) M.Ordem = Ordem_Pedido).Select(Function(M) M.Sequencia).FirstOrDefault())
            End Using
        End If
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>
    ''' Finds the product of the code typed (Funcoes_Util_Dados.Encontra_Produto): the order takes it, with
    ''' its colour and size. A grade product named without its item raises Codigo_Incompleto_Grade; an
    ''' unknown code, Campo_Incorreto on "Produto". Exigir_Item_Grade False takes the grade product itself.
    ''' </summary>
    Public Sub Consulta_Produto(Codigo As String, Optional Exigir_Item_Grade As Boolean = True)
        Dim Produto = Funcoes_Util_Dados.Encontra_Produto(Codigo, Ignorar_Codigo_Incompleto_Grade:=Not Exigir_Item_Grade)
        If Not Produto.Existe Then Throw New Campo_Incorreto("Produto", "Produto '" & Codigo & "' não encontrado.")
        Linha.Ordem_Prod_Serv = Produto.Ordem
        Linha.Ordem_Cor = Produto.Ordem_Cor
        Linha.Ordem_Tamanho = Produto.Ordem_Tamanho
        Codigo_Produto = Codigo
        Nome_Produto = Produto.Nome
        Envia_Propriedade_Alterada("Lista_Fornecedores_Nome")
    End Sub

    ''' <summary>
    ''' The search's product of the code typed in its panel, found as Consulta_Produto finds it (an unknown code raises
    ''' Campo_Incorreto on "Produto"): its key, colour, size and name go to the search's filters (*_Produto_Busca); the order
    ''' on the screen stays as it is.
    ''' </summary>
    Public Sub Consulta_Produto_Busca(Codigo As String)
        Dim Produto = Funcoes_Util_Dados.Encontra_Produto(Codigo)
        If Not Produto.Existe Then Throw New Campo_Incorreto("Produto", "Produto '" & Codigo & "' não encontrado.")
        Codigo_Produto_Busca = Codigo
        Ordem_Produto_Busca = Produto.Ordem
        Ordem_Cor_Busca = Produto.Ordem_Cor
        Ordem_Tamanho_Busca = Produto.Ordem_Tamanho
        Nome_Produto_Busca = Produto.Nome
    End Sub

    ''' <summary>Branch, customer, product, quantity and date are required (Campo_Obrigatorio_Branco names the field).</summary>
    Public Sub Validar_Campos_Obrigatorios()
        Linha.Ordem_Filial = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Filial)
        Linha.Ordem_Cli_For = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Cli_For)
        Linha.Ordem_Fornecedor = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Fornecedor)
        Validar(Linha)
    End Sub

    ''' <summary>The rule of Validar_Campos_Obrigatorios on an order's row.</summary>
    Public Shared Sub Validar(Encomenda As Encomendas)
        If Encomenda.Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Encomenda.Ordem_Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente")
        If Encomenda.Ordem_Prod_Serv = 0 Then Throw New Campo_Obrigatorio_Branco("Produto")
        If Encomenda.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Qtde.", "Informe a quantidade encomendada.")
        If Encomenda.Data Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data")
    End Sub

    ''' <summary>The key of another order of the customer for the same product (colour, size) still pending (0: none).</summary>
    Public Function Verificar_Encomendas_Iguais() As Integer
        Dim Ordem = Linha.Ordem, Cli_For = Linha.Ordem_Cli_For, Produto = Linha.Ordem_Prod_Serv, Cor = Linha.Ordem_Cor, Tamanho = Linha.Ordem_Tamanho
        Dim Pendente = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Encomendas)().Where(Function(E) E.Ordem <> Ordem AndAlso E.Ordem_Cli_For = Cli_For AndAlso E.Ordem_Prod_Serv = Produto AndAlso
                                                          E.Ordem_Cor = Cor AndAlso E.Ordem_Tamanho = Tamanho AndAlso E.Situacao = Pendente).
                                                    Select(Function(E) E.Ordem).FirstOrDefault()
        End Using
    End Function

    ''' <summary>
    ''' With the stock check on (VERIFICAR_ESTOQUE), offers the stock on hand of the product in the branch
    ''' (less what other pending orders reserved): Mensagem tells it, with the answers (Botoes, their
    ''' styles and the default). No stock, or the check off, leaves Mensagem empty.
    ''' </summary>
    Public Sub Validar_Estoque_Produto(ByRef Mensagem As String, ByRef Botoes As String(), ByRef Cores As String(), ByRef Padrao As String)
        Mensagem = ""
        Reservar = False
        Quantidade_Disponivel = 0
        If Not Controlador_Configuracao.VERIFICAR_ESTOQUE Then Exit Sub
        Dim Disponivel = Estoque_Disponivel(Linha)
        If Disponivel <= 0 Then Exit Sub
        Quantidade_Disponivel = Math.Min(Disponivel, Linha.Quantidade)
        Mensagem = Texto_Estoque(Disponivel, Linha.Quantidade)
        Botoes = {"Reservar", "Encomendar Total", "Cancelar"}
        Cores = {"Estilo_Botao_Gravar", "Estilo_Botao_Busca", "Estilo_Botao_Apagar"}
        Padrao = "Cancelar"
    End Sub

    ''' <summary>The message offering the stock on hand for an order.</summary>
    Public Shared Function Texto_Estoque(Disponivel As Decimal, Quantidade As Decimal) As String
        If Disponivel >= Quantidade Then Return "Há " & Disponivel.ToString("0.###") & " em estoque, o suficiente para esta encomenda. Reservar o estoque ou encomendar o total?"
        Return "Há " & Disponivel.ToString("0.###") & " em estoque de " & Quantidade.ToString("0.###") & " encomendados. Reservar o estoque e encomendar o restante, ou encomendar o total?"
    End Function

    ''' <summary>The stock of the order's product (colour, size) in its branch less what other pending orders reserved.</summary>
    Public Shared Function Estoque_Disponivel(Encomenda As Encomendas) As Decimal
        Dim Ordem = Encomenda.Ordem, Filial = Encomenda.Ordem_Filial, Produto = Encomenda.Ordem_Prod_Serv, Cor = Encomenda.Ordem_Cor, Tamanho = Encomenda.Ordem_Tamanho
        Dim Pendente = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Encomenda.Pendente))
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Estoque = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                           Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                           Where I.Ordem_Prod_Serv = Produto AndAlso I.Ordem_Cor = Cor AndAlso I.Ordem_Tamanho = Tamanho AndAlso Not I.Linha_Excluida AndAlso
                                 I.Estoque_Efetivado <> 0 AndAlso M.Ordem_Filial = Filial
                           Select If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado)).ToList().Sum()
            Dim Reservado = Contexto.Set(Of Encomendas)().Where(Function(E) E.Ordem <> Ordem AndAlso E.Reservado AndAlso E.Situacao = Pendente AndAlso E.Ordem_Filial = Filial AndAlso
                                                                   E.Ordem_Prod_Serv = Produto AndAlso E.Ordem_Cor = Cor AndAlso E.Ordem_Tamanho = Tamanho).
                                                             Select(Function(E) E.Quantidade_Disponivel).ToList().Sum()
            Return Estoque - Reservado
        End Using
    End Function

    ''' <summary>
    ''' Shares the stock on hand among the pending orders given: the orders of a product (colour, size) of a branch,
    ''' in date order, each take what is left of it up to their quantity (Quantidade_Disponivel). The stock is read
    ''' (Estoque) for the first order of the product; what the others had reserved goes back to it, as they take
    ''' their part here again.
    ''' </summary>
    Public Shared Sub Distribuir_Estoque(Encomendas As IEnumerable(Of Encomendas), Estoque As Func(Of Encomendas, Decimal))
        For Each Produto In Encomendas.GroupBy(Function(E) New With {Key E.Ordem_Filial, Key E.Ordem_Prod_Serv, Key E.Ordem_Cor, Key E.Ordem_Tamanho})
            Dim Ordenadas = Produto.OrderBy(Function(E) E.Data).ThenBy(Function(E) E.Sequencia).ToList()
            Dim Disponivel = Estoque(Ordenadas(0)) + Ordenadas.Skip(1).Where(Function(E) E.Reservado).Sum(Function(E) E.Quantidade_Disponivel)
            For Each Encomenda In Ordenadas
                Encomenda.Quantidade_Disponivel = Math.Max(Math.Min(Disponivel, Encomenda.Quantidade), 0D)
                ' What an order takes is reserved for it, so Estoque_Disponivel leaves it out of the next runs and orders.
                Encomenda.Reservado = Encomenda.Quantidade_Disponivel > 0
                Disponivel -= Encomenda.Quantidade_Disponivel
            Next
        Next
    End Sub

    ''' <summary>Writes the order (with who wrote it and when) and the answer to the stock offered.</summary>
    Public Sub Gravar_Encomenda()
        Validar_Campos_Obrigatorios()
        Linha.Reservado = Reservar
        Linha.Quantidade_Disponivel = If(Reservar, Quantidade_Disponivel, 0D)
        If Linha.Sequencia = 0 Then
            Dim Filial = Linha.Ordem_Filial
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Linha.Sequencia = If(Contexto.Set(Of Encomendas)().Where(Function(E) E.Ordem_Filial = Filial).Max(Function(E) CType(E.Sequencia, Integer?)), 0) + 1
            End Using
        End If
        If Ambiente.Usuario_Atual.Instancia IsNot Nothing Then Linha.Ordem_Funcionario = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
        Linha.Data_Gravacao = Date.Now
        Gravar_Linha()
        Envia_Propriedade_Alterada("Grava_Nome_Usuario_Data")
    End Sub
#End Region

#Region "Busca"
    ''' <summary>With no search given (the panel's Buscar and F11), reads the orders of the filters as they are now.</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        If Consulta Is Nothing Then Consulta = Monta_Query_Pro(Contexto_Lista)
        MyBase.Executa_Pesquisa(Consulta, Pagina, Atualizar, Sem_Rastreamento, Acrescentar, Selecionar_Primeira, Sem_Evento)
    End Sub

    ''' <summary>The orders of the search filters, newest first, as the grid shows them.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Filial = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Filial_Busca)
        Dim Cli_For = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Cli_For_Busca)
        Dim Fornecedor = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Fornecedor_Busca)
        Dim Data = Data_Encomenda_Busca, Sequencia = Sequencia_Encomenda_Busca, Produto = Ordem_Produto_Busca
        Dim Cor = Ordem_Cor_Busca, Tamanho = Ordem_Tamanho_Busca, Situacao_Filtro = If(Situacao_Busca, ""), Sem_Pedido = Somente_Sem_Pedido_Busca
        Dim Consulta = Contexto_Pesquisa.Set(Of Encomendas)().AsNoTracking().Where(Function(E) (Filial = 0 OrElse E.Ordem_Filial = Filial) AndAlso
            (Cli_For = 0 OrElse E.Ordem_Cli_For = Cli_For) AndAlso (Fornecedor = 0 OrElse E.Ordem_Fornecedor = Fornecedor) AndAlso
            (Sequencia = 0 OrElse E.Sequencia = Sequencia) AndAlso (Produto = 0 OrElse E.Ordem_Prod_Serv = Produto) AndAlso
            (Cor = 0 OrElse E.Ordem_Cor = Cor) AndAlso (Tamanho = 0 OrElse E.Ordem_Tamanho = Tamanho) AndAlso
            (Situacao_Filtro = "" OrElse E.Situacao = Situacao_Filtro) AndAlso (Not Sem_Pedido OrElse (E.Ordem_Movimento_Pedido = 0 AndAlso Not (E.Reservado AndAlso E.Quantidade_Disponivel >= E.Quantidade))))
        If Data IsNot Nothing Then
            Dim Dia = Data.Value.Date, Seguinte = Data.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(E) E.Data >= Dia AndAlso E.Data < Seguinte)
        End If
        Return Linhas_Grid(Contexto_Pesquisa, Consulta.OrderByDescending(Function(E) E.Data).ThenByDescending(Function(E) E.Sequencia).ToList()).AsQueryable()
    End Function

    ''' <summary>The orders with the codes and names of their branch, people, product, colour, size and operator.</summary>
    Public Shared Function Linhas_Grid(Contexto As S9DbContext, Lidas As List(Of Encomendas)) As List(Of View_Encomendas)
        Dim Filiais = Contexto.Set(Of Filiais)().AsNoTracking().ToList().ToDictionary(Function(F) F.Ordem)
        Dim Pessoas_Ordens = Lidas.Select(Function(E) E.Ordem_Cli_For).Concat(Lidas.Select(Function(E) E.Ordem_Fornecedor)).Distinct().ToList()
        Dim Pessoas = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Pessoas_Ordens.Contains(C.Ordem)).ToList().ToDictionary(Function(C) C.Ordem)
        Dim Produtos_Ordens = Lidas.Select(Function(E) E.Ordem_Prod_Serv).Distinct().ToList()
        Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) Produtos_Ordens.Contains(P.Ordem)).ToList().ToDictionary(Function(P) P.Ordem)
        Dim Cores = Contexto.Set(Of Cores)().AsNoTracking().ToList().ToDictionary(Function(C) C.Ordem)
        Dim Tamanhos = Contexto.Set(Of Tamanhos)().AsNoTracking().ToList().ToDictionary(Function(T) T.Ordem)
        Dim Funcionarios = Contexto.Set(Of Funcionarios)().AsNoTracking().ToList().ToDictionary(Function(F) F.Ordem)
        Dim Pedidos_Ordens = Lidas.Select(Function(E) E.Ordem_Movimento_Pedido).Where(Function(O) O <> 0).Distinct().ToList()
        Dim Pedidos = Contexto.Set(Of Movimento)().Where(Function(M) Pedidos_Ordens.Contains(M.Ordem)).Select(Function(M) New With {M.Ordem, M.Sequencia}).ToList().ToDictionary(Function(M) M.Ordem, Function(M) M.Sequencia)
        Return Lidas.Select(Function(E) New View_Encomendas With {
            .Ordem = E.Ordem, .Sequencia = E.Sequencia, .Data = E.Data, .Quantidade = E.Quantidade, .Situacao = E.Situacao, .Cliente_Avisado = E.Cliente_Avisado,
            .Sequencia_Movimento_Pedido = If(Pedidos.ContainsKey(E.Ordem_Movimento_Pedido), Pedidos(E.Ordem_Movimento_Pedido), 0),
            .Codigo_Filial = If(Filiais.ContainsKey(E.Ordem_Filial), CStr(Filiais(E.Ordem_Filial).Codigo), ""), .Nome_Filial = If(Filiais.ContainsKey(E.Ordem_Filial), Filiais(E.Ordem_Filial).Nome, ""),
            .Codigo_Cliente = If(Pessoas.ContainsKey(E.Ordem_Cli_For), CStr(Pessoas(E.Ordem_Cli_For).Codigo), ""), .Nome_Cliente = If(Pessoas.ContainsKey(E.Ordem_Cli_For), Pessoas(E.Ordem_Cli_For).Nome, ""),
            .Codigo_Fornecedor = If(Pessoas.ContainsKey(E.Ordem_Fornecedor), CStr(Pessoas(E.Ordem_Fornecedor).Codigo), ""), .Nome_Fornecedor = If(Pessoas.ContainsKey(E.Ordem_Fornecedor), Pessoas(E.Ordem_Fornecedor).Nome, ""),
            .Codigo_Prod_Serv = If(Produtos.ContainsKey(E.Ordem_Prod_Serv), Produtos(E.Ordem_Prod_Serv).Codigo, ""), .Nome_Prod_Serv = If(Produtos.ContainsKey(E.Ordem_Prod_Serv), Produtos(E.Ordem_Prod_Serv).Nome, ""),
            .Codigo_Cor = If(Cores.ContainsKey(E.Ordem_Cor), CStr(Cores(E.Ordem_Cor).Codigo), ""), .Nome_Cor = If(Cores.ContainsKey(E.Ordem_Cor), Cores(E.Ordem_Cor).Nome, ""),
            .Codigo_Tamanho = If(Tamanhos.ContainsKey(E.Ordem_Tamanho), CStr(Tamanhos(E.Ordem_Tamanho).Codigo), ""), .Nome_Tamanho = If(Tamanhos.ContainsKey(E.Ordem_Tamanho), Tamanhos(E.Ordem_Tamanho).Nome, ""),
            .Codigo_Operador = If(Funcionarios.ContainsKey(E.Ordem_Funcionario), CStr(Funcionarios(E.Ordem_Funcionario).Codigo), ""), .Nome_Operador = If(Funcionarios.ContainsKey(E.Ordem_Funcionario), Funcionarios(E.Ordem_Funcionario).Apelido, "")}).ToList()
    End Function
#End Region

#Region "Pedido de compra"
    ''' <summary>
    ''' Makes the purchase order of the written order (to its supplier, with the purchase orders' operation
    ''' of the settings) and links it to the order. An order not written, with no supplier or already in a
    ''' purchase order is refused (Campo_Incorreto).
    ''' </summary>
    Public Function Consultar_Pedido_Compra_Encomenda() As Task
        If Linha.Ordem = 0 Then Throw New Campo_Incorreto("Encomenda", "É necessário gravar a encomenda antes.")
        If Linha.Ordem_Movimento_Pedido <> 0 Then Throw New Campo_Incorreto("Encomenda", "Esta encomenda já está no pedido de compra " & Linha.Sequencia_Movimento_Pedido & ".")
        If Linha.Ordem_Fornecedor = 0 Then Throw New Campo_Incorreto("Fornecedor", "Informe o fornecedor da encomenda para gerar o pedido de compra.")
        Dim Pedidos = Classe_Movimento_Encomendas_Pedido_Compra.Gerar_Pedidos_Compra({Linha}, Controlador_Configuracao.ORDEM_MOVIMENTO_PEDIDO_COMPRA, Controlador_Configuracao.Tabela_Preco_Selecionada)
        Acha1(CLng(Linha.Ordem), Nothing, True)
        Carregar_Detalhes()
        Return Task.CompletedTask
    End Function
#End Region

End Class
