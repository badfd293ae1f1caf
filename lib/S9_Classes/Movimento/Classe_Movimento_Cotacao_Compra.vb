Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' A purchase quotation (Movimento_Cotacao_Compra): the products to be quoted
''' (Controlador_Cotacao_Prod_Serv, the line being entered in its Linha) and the suppliers asked
''' (Controlador_Cotacao_Fornecedores). Gravar writes the quotation with both lists; Fechar_Cotacao
''' closes it.
''' </summary>
Public Class Classe_Movimento_Cotacao_Compra
    Inherits S9Classe_Dados(Of Movimento_Cotacao_Compra)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The products of the quotation; its Linha is the product being entered.</summary>
    Public ReadOnly Property Controlador_Cotacao_Prod_Serv As New Classe_Movimento_Cotacao_Compra_Prod_Serv

    ''' <summary>The suppliers asked for prices.</summary>
    Public ReadOnly Property Controlador_Cotacao_Fornecedores As New Classe_Movimento_Cotacao_Compra_Fornecedores

    ''' <summary>The entry operation of the purchase orders the quotation generates.</summary>
    Public ReadOnly Property Detalhe_Operacao_Entrada As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The descriptions of the orders generated, one per sequence.</summary>
    Public ReadOnly Property Lista_Descricao_Sequencia As New List(Of String)

    Private _Ordem_Fornecedor_Selecionado As Integer

    ''' <summary>The supplier chosen in the list of suppliers (0: none).</summary>
    Public Property Ordem_Fornecedor_Selecionado As Integer
        Get
            Return _Ordem_Fornecedor_Selecionado
        End Get
        Set(value As Integer)
            _Ordem_Fornecedor_Selecionado = value
            Envia_Propriedade_Alterada("Ordem_Fornecedor_Selecionado")
        End Set
    End Property

    ''' <summary>A new quotation of the current branch, starting today, with no product or supplier.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Data_Inicio = Date.Today
        Linha.Ordem_Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Controlador_Cotacao_Prod_Serv.Carregar(0)
        Controlador_Cotacao_Fornecedores.Carregar(0)
        Ordem_Fornecedor_Selecionado = 0
    End Sub

    ''' <summary>Reads the quotation with its products and suppliers.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Not MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return False
        Controlador_Cotacao_Prod_Serv.Carregar(Linha.Ordem)
        Controlador_Cotacao_Fornecedores.Carregar(Linha.Ordem)
        Return True
    End Function

    ''' <summary>A fresh context for the next reading of the quotation, so it shows the stored values.</summary>
    Public Sub Limpa_Contexto_Linha()
        If Contexto_Linha IsNot Nothing AndAlso Contexto_Linha IsNot Contexto_Lista Then Contexto_Linha.Dispose()
        Contexto_Linha = Nothing
    End Sub

    ''' <summary>Refuses a quotation with no description, a period that ends before it starts, or a closed one.</summary>
    Public Sub Validar()
        If Linha.Fechada Then Throw New Campo_Incorreto("Cotação", "Esta cotação já foi fechada e não pode ser alterada.")
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição", "Informe a descrição da cotação.")
        If Linha.Data_Inicio.HasValue AndAlso Linha.Data_Fim.HasValue AndAlso Linha.Data_Fim.Value < Linha.Data_Inicio.Value Then
            Throw New Campo_Incorreto("Data de Fim", "A data de fim deve ser igual ou posterior à data de início.")
        End If
    End Sub

    ''' <summary>Checks and writes the quotation, then its products and suppliers.</summary>
    Public Sub Gravar()
        Validar()
        Gravar_Linha()
        Controlador_Cotacao_Prod_Serv.Gravar(Linha.Ordem)
        Controlador_Cotacao_Fornecedores.Gravar(Linha.Ordem)
    End Sub

    ''' <summary>Closes the quotation: from now on it cannot change.</summary>
    Public Sub Fechar_Cotacao()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Cotação", "Grave a cotação antes de fechá-la.")
        Linha.Fechada = True
        Gravar_Linha()
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>Deletes the quotation with its products and suppliers.</summary>
    Public Overrides Sub Apagar_Linha()
        If Linha.Ordem <> 0 Then
            Controlador_Cotacao_Prod_Serv.Carregar(0)
            Controlador_Cotacao_Fornecedores.Carregar(0)
            Controlador_Cotacao_Prod_Serv.Gravar(Linha.Ordem)
            Controlador_Cotacao_Fornecedores.Gravar(Linha.Ordem)
        End If
        MyBase.Apagar_Linha()
    End Sub

#Region "Produtos"

    ''' <summary>
    ''' Puts the product found (with its colour and size) in the line being entered, keeping the
    ''' quantity typed.
    ''' </summary>
    Public Sub Adiciona_Produto(Ordem_Prod_Serv As Integer, Codigo As String, Nome As String,
                                Ordem_Cor As Integer, Codigo_Cor As String, Nome_Cor As String,
                                Ordem_Tamanho As Integer, Codigo_Tamanho As String, Nome_Tamanho As String,
                                Optional Ordem_Edicao As Integer = 0,
                                Optional Qtde_Fracionada_Casas_Decimais As Decimal = 0,
                                Optional Preco_Fracionado_Casas_Decimais As Decimal = 2)
        With Controlador_Cotacao_Prod_Serv.Linha
            .Ordem_Prod_Serv = Ordem_Prod_Serv : .Prod_Serv_Codigo = Codigo : .Prod_Serv_Nome = Nome
            .Ordem_Cor = Ordem_Cor : .Cores_Codigo = Codigo_Cor : .Cores_Nome = Nome_Cor
            .Ordem_Tamanho = Ordem_Tamanho : .Tamanhos_Codigo = Codigo_Tamanho : .Tamanhos_Nome = Nome_Tamanho
            .Qtde_Fracionada_Casas_Decimais = Qtde_Fracionada_Casas_Decimais
        End With
    End Sub

    ''' <summary>Whether the product (colour and size) of the line being entered is already in the list.</summary>
    Public Function Ja_Adicionou_Produto() As Boolean
        Return Classe_Movimento_Cotacao_Compra_Prod_Serv.Contem(Controlador_Cotacao_Prod_Serv.Itens, Controlador_Cotacao_Prod_Serv.Linha)
    End Function

    ''' <summary>Adds the line being entered to the products (product and quantity required) and starts a new one.</summary>
    Public Sub Adiciona_Prod_Serv()
        Dim Item = Controlador_Cotacao_Prod_Serv.Linha
        Classe_Movimento_Cotacao_Compra_Prod_Serv.Validar_Item(Item)
        Controlador_Cotacao_Prod_Serv.Lista.Add(Item)
        Controlador_Cotacao_Prod_Serv.Nova_Linha()
    End Sub

    ''' <summary>Takes the products given out of the list (deleted with the next Gravar).</summary>
    Public Sub Remover_Prododuto(Itens As IEnumerable(Of View_Movimento_Cotacao_Compra_Prod_Serv))
        For Each Item In Itens.ToList
            Controlador_Cotacao_Prod_Serv.Lista.Remove(Item)
        Next
    End Sub

#End Region

#Region "Fornecedores"

    ''' <summary>Whether the supplier is already asked in this quotation.</summary>
    Public Function Ja_Adicionou_Fornecedor(Ordem_Fornecedor As Integer) As Boolean
        Return Controlador_Cotacao_Fornecedores.Itens.Any(Function(F) F.Ordem_Fornecedor = Ordem_Fornecedor)
    End Function

    ''' <summary>Adds the supplier to the quotation (a supplier is required, once).</summary>
    Public Sub Adiciona_Fornecedor(Ordem_Fornecedor As Integer, Codigo_Fornecedor As Long, Nome_Fornecedor As String, Fone1 As String, Fone2 As String)
        If Ordem_Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "Informe o fornecedor.")
        If Ja_Adicionou_Fornecedor(Ordem_Fornecedor) Then Throw New Valor_Ja_Esta_na_Lista("Fornecedor", "O fornecedor já está na lista.")
        Dim Email As String = ""
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Email = Contexto.Set(Of Cli_For_Contatos)().Where(Function(C) C.Ordem_Cli_For = Ordem_Fornecedor AndAlso C.Email <> "").Select(Function(C) C.Email).FirstOrDefault
        End Using
        Controlador_Cotacao_Fornecedores.Lista.Add(New View_Movimento_Cotacao_Compra_Fornecedores With {
            .Ordem_Fornecedor = Ordem_Fornecedor, .Cli_For_Codigo = CStr(Codigo_Fornecedor), .Cli_For_Nome = Nome_Fornecedor,
            .Cli_For_Fone_1 = Fone1, .Cli_For_Fone_2 = Fone2, .Cli_For_Email = If(Email, ""), .Email_Enviado = False})
    End Sub

    ''' <summary>Takes the suppliers given out of the quotation (deleted with the next Gravar).</summary>
    Public Sub Remover_Fornecedor(Fornecedores As IEnumerable(Of View_Movimento_Cotacao_Compra_Fornecedores))
        For Each Fornecedor In Fornecedores.ToList
            Controlador_Cotacao_Fornecedores.Lista.Remove(Fornecedor)
            If Fornecedor.Ordem_Fornecedor = Ordem_Fornecedor_Selecionado Then Ordem_Fornecedor_Selecionado = 0
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Makes the stored rows of Da_Cotacao the rows given: a row with no key is inserted (and takes
    ''' its key), a stored one takes the values given, a stored one not given is deleted.
    ''' </summary>
    Friend Shared Sub Gravar_Linhas(Of T As Class)(Conexao As String, Caminho_ArqID As String, Linhas As List(Of T),
                                                Da_Cotacao As Expressions.Expression(Of Func(Of T, Boolean)),
                                                Chave As Func(Of T, Integer), Atribuir_Chave As Action(Of T, Integer))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Gravadas = Contexto.Set(Of T)().Where(Da_Cotacao).ToList
            Dim Chaves = Linhas.Select(Chave).Where(Function(C) C <> 0).ToList
            For Each Gravada In Gravadas.Where(Function(G) Not Chaves.Contains(Chave(G))).ToList
                Contexto.Set(Of T)().Remove(Gravada)
            Next
            Dim Novas As New List(Of KeyValuePair(Of T, T))
            For Each Linha_Dada In Linhas
                Dim Destino = Gravadas.FirstOrDefault(Function(G) Chave(Linha_Dada) <> 0 AndAlso Chave(G) = Chave(Linha_Dada))
                If Destino Is Nothing Then
                    Destino = Activator.CreateInstance(Of T)()
                    Contexto.Set(Of T)().Add(Destino)
                    Novas.Add(New KeyValuePair(Of T, T)(Linha_Dada, Destino))
                End If
                Dim Ordem = Chave(Destino)
                Contexto.Entry(Destino).CurrentValues.SetValues(Linha_Dada)
                Atribuir_Chave(Destino, Ordem)
            Next
            Contexto.SaveChanges()
            For Each Par In Novas
                Atribuir_Chave(Par.Key, Chave(Par.Value))
            Next
        End Using
    End Sub

#Region "E-mail, relatórios e pedidos"

    ''' <summary>The e-mail to the suppliers, made by the screen when it is asked to send.</summary>
    Public Property Controlador_Email As Classe_Movimento_Cotacao_Compra_Enviar_Email

    Private _Controlador_Relatorios As Classe_Movimento_Cotacao_Compra_Relatorio

    ''' <summary>The printed quotation.</summary>
    Public ReadOnly Property Controlador_Relatorios As Classe_Movimento_Cotacao_Compra_Relatorio
        Get
            If _Controlador_Relatorios Is Nothing Then _Controlador_Relatorios = New Classe_Movimento_Cotacao_Compra_Relatorio(Me)
            Return _Controlador_Relatorios
        End Get
    End Property

    ''' <summary>
    ''' Makes the purchase order of the quotation to the supplier chosen: an entry of the entry operation chosen with
    ''' the products of the quotation (colour, size, quantity), priced by the product's last cost in the branch. The
    ''' products that could not be put in the order come back with why; the order's description goes to
    ''' Lista_Descricao_Sequencia.
    ''' </summary>
    Public Async Function Gerar_Pedido() As Task(Of Dictionary(Of Movimento_Item, Exception))
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("Cotação", "Grave a cotação antes de gerar o pedido.")
        Dim Operacao = If(Detalhe_Operacao_Entrada.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Operacao_Entrada.Valor_Salvar), 0, CInt(Detalhe_Operacao_Entrada.Valor_Salvar))
        If Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "O campo 'Operação' deve ser preenchido.")
        Dim Fornecedor = Ordem_Fornecedor_Selecionado
        If Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "Selecione o fornecedor do pedido.")
        Dim Produtos = Controlador_Cotacao_Prod_Serv.Itens.ToList()
        If Produtos.Count = 0 Then Throw New Campo_Incorreto("Produtos", "A cotação não tem produtos.")
        Dim Filial = Linha.Ordem_Filial
        Dim Erros As New Dictionary(Of Movimento_Item, Exception)
        Dim Sequencia = Await Task.Run(Function() Gravar_Pedido(Produtos, Fornecedor, Operacao, Filial, Erros))
        If Sequencia <> "" Then Lista_Descricao_Sequencia.Add("Pedido " & Sequencia & " - " & Linha.Descricao)
        Return Erros
    End Function

    ''' <summary>Gerar_Pedido: True when every product of the quotation went into the order.</summary>
    Public Async Function Gera_Pedido(Tela_Raiz As Object, Tela_Em_Si As Object) As Task(Of Boolean)
        Return (Await Gerar_Pedido()).Count = 0
    End Function

    ''' <summary>Writes the order of the products given (its sequence; "" when no product could go in it).</summary>
    Private Function Gravar_Pedido(Produtos As List(Of View_Movimento_Cotacao_Compra_Prod_Serv), Fornecedor As Integer, Operacao As Integer, Filial As Integer,
                                   Erros As Dictionary(Of Movimento_Item, Exception)) As String
        Dim Pedido As New Classe_Movimento_Entrada_Tela_Entrada
        Pedido.Nova_Linha()
        Pedido.Linha.Ordem_Filial = Filial
        Pedido.Inicia_Cli_For(Fornecedor)
        Pedido.Controlador_Operacoes.Acha1_Movimento_Ordem(Operacao)
        Dim Adicionados = 0
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Produto_Cotado In Produtos
                Dim Item = Pedido.Controlador_Itens.Instanciar_Linha()
                Try
                    Dim Ordem_Prod_Serv = Produto_Cotado.Ordem_Prod_Serv
                    Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = Ordem_Prod_Serv)
                    If Produto Is Nothing Then Throw New Campo_Incorreto("Produto", "O produto " & Produto_Cotado.Prod_Serv_Codigo & " não foi encontrado.")
                    If Produto_Cotado.Quantidade <= 0 Then Throw New Campo_Incorreto("Quantidade", "O produto " & Produto_Cotado.Prod_Serv_Codigo & " não tem quantidade.")
                    Dim Custo = Contexto.Set(Of Prod_Serv_Filial)().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Filial = Filial).
                        Select(Function(P) CType(P.Preco_Custo, Decimal?)).FirstOrDefault()
                    With Item.Linha_Banco_Dados
                        .Ordem_Prod_Serv = Produto.Ordem
                        .Codigo = Produto.Codigo
                        .Nome = Produto.Nome
                        .Tipo = Produto.Tipo
                        .Ordem_Cor = Produto_Cotado.Ordem_Cor
                        .Ordem_Tamanho = Produto_Cotado.Ordem_Tamanho
                    End With
                    Item.Controlador_Movimento_Item = Pedido.Controlador_Itens
                    Item.Preco_Unitario = If(Custo, 0D)
                    Item.Quantidade = Produto_Cotado.Quantidade
                    Pedido.Controlador_Itens.Lista_Adiciona_Linha(Item)
                    Adicionados += 1
                Catch ex As Exception
                    Item.Linha_Banco_Dados.Codigo = Produto_Cotado.Prod_Serv_Codigo
                    Item.Linha_Banco_Dados.Nome = Produto_Cotado.Prod_Serv_Nome
                    Erros(Item) = ex
                End Try
            Next
        End Using
        If Adicionados = 0 Then Return ""
        Pedido.Calcula_Campos_Totalizadores(Nothing)
        Pedido.Gravar()
        Return CStr(Pedido.Linha.Sequencia)
    End Function

#End Region

#Region "Busca"

    ''' <summary>Searches the quotations whose description holds the text (all of them for an empty text).</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Texto = _Texto_Pesquisa
        Dim Consulta As IQueryable(Of Movimento_Cotacao_Compra) = Contexto_Pesquisa.Set(Of Movimento_Cotacao_Compra)()
        If Texto <> "" Then Consulta = Consulta.Where(Function(C) C.Descricao.Contains(Texto))
        Return Consulta.OrderByDescending(Function(C) C.Ordem)
    End Function

#End Region

End Class
