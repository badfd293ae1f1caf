Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The entries of the customers' tab accounts (screen Tela_Conta_Caderno_Lancamento): each is a purchase on credit
''' (Saida) or a return (Entrada) of a customer who has a tab account (Cli_For.Tem_Conta), with its branch, sellers,
''' product, quantity and value, and the exit movement it came from; the account is closed and charged later, which
''' pays the entries (Valor_Pago, Qtde_Paga). The account's balance is what its entries leave open.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_v2
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Busca_Conta_Caderno)

    Private Shared ReadOnly Property Conexao_Atual As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Codigo", "Nome", "Ordem")
    ''' <summary>
    ''' The exit movement typed by its sequence (Valor_Chave), which counts per branch: among those of the entry's branch
    ''' (Detalhe_Filial); Valor_Salvar is its Ordem.
    ''' </summary>
    Public ReadOnly Property Detalhe_Movimento As New Detalhes_Sub_Tabela(Of Movimento, View_Financeiro_Contas_Busca_Conta_Caderno)(Conexao_Atual, "Sequencia", "Sequencia", "Ordem",
                                                                                                                                Filtro:=Function(M) M.Entrada_Saida = "S" AndAlso M.Ordem_Filial = Ordem_Filial_Lancamento)

    Private ReadOnly Property Ordem_Filial_Lancamento As Integer
        Get
            Return Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        End Get
    End Property

    ''' <summary>The exit movement the entry came from, as the screen opened from a sale names it (Detalhe_Movimento).</summary>
    Public ReadOnly Property Detalhe_Movimento_Gerado As Detalhes_Sub_Tabela(Of Movimento, View_Financeiro_Contas_Busca_Conta_Caderno)
        Get
            Return Detalhe_Movimento
        End Get
    End Property

    Public ReadOnly Property Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2

    Public Property Codigo_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
    Public Property Ordem_Prod_Serv As Integer
    Public Property Ordem_Cor As Integer
    Public Property Ordem_Tamanho As Integer
    ''' <summary>Saida: a purchase that adds to the account; Entrada: a return that takes from it (Nothing is a purchase).</summary>
    Public Property Saida_Ou_Entrada As Tipo_Operacao?

    ''' <summary>Raised when a search fails.</summary>
    Public Event Ocorreu_Erro(Ex As Exception)

    Public Sub New()
        MyBase.New(Conexao_Atual, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Pesquisa_Concluida, AddressOf Preencher_Clientes
    End Sub

    ''' <summary>The customers' code and name of the entries found, for the list's customer column.</summary>
    Private Sub Preencher_Clientes(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)
        If e.Exception IsNot Nothing OrElse Lista Is Nothing OrElse Lista.Count = 0 Then Exit Sub
        Dim Lancamentos = Lista.Cast(Of View_Financeiro_Contas_Busca_Conta_Caderno)().ToList()
        Dim Clientes = Lancamentos.Select(Function(L) L.Ordem_Cli_For).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Cadastros = Contexto.Set(Of Cli_For)().Where(Function(C) Clientes.Contains(C.Ordem)).
                            Select(Function(C) New With {C.Ordem, C.Codigo, C.Nome}).ToList().ToDictionary(Function(C) C.Ordem)
            For Each Lancamento In Lancamentos.Where(Function(L) Cadastros.ContainsKey(L.Ordem_Cli_For))
                Lancamento.Codigo_Cliente = Cadastros(Lancamento.Ordem_Cli_For).Codigo
                Lancamento.Nome_Cliente = Cadastros(Lancamento.Ordem_Cli_For).Nome
            Next
        End Using
    End Sub

    Public Overrides Property Linha As View_Financeiro_Contas_Busca_Conta_Caderno
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Financeiro_Contas_Busca_Conta_Caderno)
            ' A new entry left for one read from the search is not written with it.
            If Linha_Nova AndAlso MyBase.Linha IsNot Nothing AndAlso MyBase.Linha IsNot value Then Contexto_Linha.Entry(MyBase.Linha).State = System.Data.Entity.EntityState.Detached
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            ' An entry read from the search is written back over itself; only one never written (Ordem 0) is inserted.
            Linha_Nova = (value.Ordem = 0)
            Detalhe_Filial.Valor_Salvar = value.Ordem_Filial
            Detalhe_Cli_For.Valor_Salvar = value.Ordem_Cli_For
            Detalhe_Vendedor.Valor_Salvar = value.Ordem_Vendedor1
            Detalhe_Vendedor2.Valor_Salvar = value.Ordem_Vendedor2
            Detalhe_Movimento.Valor_Salvar = value.Ordem_Movimento
            Ordem_Prod_Serv = value.Ordem_Prod_Serv
            Ordem_Cor = value.Ordem_Cor
            Ordem_Tamanho = value.Ordem_Tamanho
            Codigo_Prod_Serv = value.Prod_Serv_Codigo
            Nome_Prod_Serv = value.Descricao
            Saida_Ou_Entrada = If(value.Tipo_Operacao = "E", Tipo_Operacao.Entrada, Tipo_Operacao.Saida)
        End Set
    End Property

    ''' <summary>A new entry of today, open, of the branch logged in.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Data_Emissao = Date.Today
        Linha.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Linha.Tipo_Operacao = "S"
        Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Cli_For, Detalhe_Vendedor, Detalhe_Vendedor2, Detalhe_Movimento}
            Detalhe.Valor_Salvar = Nothing
        Next
        Ordem_Prod_Serv = 0 : Ordem_Cor = 0 : Ordem_Tamanho = 0
        Codigo_Prod_Serv = Nothing : Nome_Prod_Serv = Nothing
        Saida_Ou_Entrada = Nothing
    End Sub

    ''' <summary>The customer chosen has a tab account (Cli_For.Tem_Conta).</summary>
    Public ReadOnly Property Cliente_Tem_Conta As Boolean
        Get
            Return Detalhe_Cli_For.Linha_Detalhe IsNot Nothing AndAlso Detalhe_Cli_For.Linha_Detalhe.Tem_Conta
        End Get
    End Property

    ''' <summary>The quantity the value paid pays, in the proportion of the quantity to the value of the entry.</summary>
    Public Sub Recalcular_Qtde_Paga()
        If Linha Is Nothing Then Exit Sub
        Linha.Qtde_Paga = If(Linha.Valor_Base = 0, 0D, Math.Round(Linha.Qtde_Base * Linha.Valor_Pago / Linha.Valor_Base, 2))
    End Sub

    ''' <summary>
    ''' Moves the fields of the entry into Linha and checks them: branch, customer, date and a value above zero are
    ''' required, a quantity too when a product is given; the value and quantity cannot be less than what is paid.
    ''' </summary>
    Public Shared Sub Preencher_Linha(Linha As View_Financeiro_Contas_Busca_Conta_Caderno, Filial As Integer, Cliente As Integer,
                                      Vendedor1 As Integer, Vendedor2 As Integer, Movimento As Integer, Sequencia As String,
                                      Prod_Serv As Integer, Cor As Integer, Tamanho As Integer, Codigo_Prod_Serv As String,
                                      Saida_Ou_Entrada As Tipo_Operacao?)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Cliente = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente")
        If Linha.Data_Emissao Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data")
        If Linha.Valor_Base <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Prod_Serv <> 0 AndAlso Linha.Qtde_Base <= 0 Then Throw New Campo_Obrigatorio_Branco("Qtde.")
        If Linha.Valor_Base < Linha.Valor_Pago Then Throw New Campo_Incorreto("Valor Base", "O valor não pode ser menor que o valor já pago (" & Linha.Valor_Pago.ToString("N2") & ").")
        If Linha.Qtde_Base < Linha.Qtde_Paga Then Throw New Campo_Incorreto("Qtde. Base", "A quantidade não pode ser menor que a quantidade já paga (" & Linha.Qtde_Paga.ToString("N2") & ").")

        Linha.Ordem_Filial = Filial
        Linha.Ordem_Cli_For = Cliente
        Linha.Ordem_Vendedor1 = Vendedor1
        Linha.Ordem_Vendedor2 = Vendedor2
        Linha.Ordem_Movimento = Movimento
        Linha.Codigo_Sequencia = If(Movimento = 0, Nothing, Sequencia)
        Linha.Ordem_Prod_Serv = Prod_Serv
        Linha.Ordem_Cor = If(Prod_Serv = 0, 0, Cor)
        Linha.Ordem_Tamanho = If(Prod_Serv = 0, 0, Tamanho)
        Linha.Prod_Serv_Codigo = If(Prod_Serv = 0, Nothing, Codigo_Prod_Serv)
        Linha.Tipo_Operacao = If(Saida_Ou_Entrada = Tipo_Operacao.Entrada, "E", "S")
    End Sub

    ''' <summary>Writes the entry (Preencher_Linha checks it first).</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing Then Throw New Campo_Obrigatorio_Branco("Cliente")
        Preencher_Linha(Linha, Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial), Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cli_For), Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Vendedor), Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Vendedor2),
                        Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Movimento), CStr(Detalhe_Movimento.Valor_Chave), Ordem_Prod_Serv, Ordem_Cor, Ordem_Tamanho, Codigo_Prod_Serv, Saida_Ou_Entrada)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>
    ''' The receipt of the entry written: a new receipt (not yet written) from its customer, of its value, with one line giving
    ''' its description and value (Classe_Financeiro_Recibos.Gerar).
    ''' </summary>
    Public ReadOnly Property Controlador_Recibo As Classe_Financeiro_Recibos
        Get
            Dim Recibo As New Classe_Financeiro_Recibos(Tela_De_Origem.Conta_Caderno, False)
            Recibo.Gerar({New Financeiro_Contas With {.Ordem = Linha.Ordem, .Ordem_Cli_For = Linha.Ordem_Cli_For, .Descricao = Linha.Descricao, .Valor_Total = Linha.Valor_Base}})
            Recibo.Linha.Nome_Cli_For = CStr(Detalhe_Cli_For.Valor_Detalhe)
            Return Recibo
        End Get
    End Property

    ''' <summary>Deletes the entry, which stays the current line (the screen logs it, then starts a new one).</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Apagada = Linha
        MyBase.Apagar_Linha()
        MyBase.Linha = Apagada
    End Sub

    ''' <summary>What the entries leave open: the purchases' value less what is paid, less the returns' open value.</summary>
    Public Shared Function Saldo(Lancamentos As IEnumerable(Of View_Financeiro_Contas_Busca_Conta_Caderno)) As Decimal
        Return Lancamentos.Sum(Function(L) If(L.Tipo_Operacao = "E", -1D, 1D) * (L.Valor_Base - L.Valor_Pago))
    End Function

    ''' <summary>The balance of the tab account of the customer Ordem_Cli_For (Saldo of all his entries).</summary>
    Public Function Saldo_Conta(Ordem_Cli_For As Integer) As Decimal
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Saldo(Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)().Where(Function(L) L.Ordem_Cli_For = Ordem_Cli_For).ToList())
        End Using
    End Function

    ''' <summary>The entries of the filters (Filtro).</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtro.Filtrar(Contexto_Pesquisa.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)())
    End Function

    ''' <summary>Searches the entries of the filters; a failure is told by Ocorreu_Erro.</summary>
    Public Overrides Sub Pesquisar()
        Try
            MyBase.Pesquisar()
        Catch Ex As Exception
            RaiseEvent Ocorreu_Erro(Ex)
        End Try
    End Sub

End Class
