Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the customers' tab accounts: the entries of the tab accounts (purchases and returns) made between
''' two dates, of the branch, customer, class of customers and sellers chosen (all when none). Analitico lists each
''' entry under its customer (a page each when Quebra_Pagina) with its value, what was paid and what it leaves open;
''' Sintetico gives one line per customer with its purchases, returns, what was paid and its balance. The customers
''' follow Ordem (Analitico) or Ordem_Total_Cliente (Sintetico). Pesquisar_Conta_Caderno reads the entries and raises
''' Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Conta_Cliente_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Ordem_Nome As String = "Nome"
    Public Const Ordem_Codigo As String = "Código"
    Public Const Ordem_Maior_Saldo As String = "Maior Saldo"
    Public Const Ordem_Menor_Saldo As String = "Menor Saldo"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private _Tipo As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico
    Private _Ordem As String = Ordem_Nome
    Private _Ordem_Total_Cliente As String = Ordem_Nome
    Private _Quebra_Pagina As Boolean

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor1 As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public ReadOnly Property Lista_Ordens As String() = {Ordem_Nome, Ordem_Codigo}
    Public ReadOnly Property Lista_Ordens_Total_Cliente As String() = {Ordem_Nome, Ordem_Codigo, Ordem_Maior_Saldo, Ordem_Menor_Saldo}

    ''' <summary>The entries read by the last search, under their customers.</summary>
    Public Property Lista As New List(Of Linha_Conta_Cliente)

    Public Property Tipo As Tipo_Relatorios_Contas
        Get
            Return _Tipo
        End Get
        Set(value As Tipo_Relatorios_Contas)
            If Not SetProperty(_Tipo, value) Then Exit Property
            Envia_Propriedade_Alterada("Analitico")
            Envia_Propriedade_Alterada("Sintetico")
        End Set
    End Property

    ''' <summary>Each entry under its customer (the order of the customers and the page break apply).</summary>
    Public ReadOnly Property Analitico As Boolean
        Get
            Return Tipo <> Tipo_Relatorios_Contas.Sintetico
        End Get
    End Property

    ''' <summary>One line per customer (the order of the totals applies).</summary>
    Public ReadOnly Property Sintetico As Boolean
        Get
            Return Not Analitico
        End Get
    End Property

    ''' <summary>The order of the customers in Analitico: by name or by code.</summary>
    Public Property Ordem As String
        Get
            Return _Ordem
        End Get
        Set(value As String)
            SetProperty(_Ordem, value)
        End Set
    End Property

    ''' <summary>The order of the customers in Sintetico: by name, by code, the greatest or the smallest balance first.</summary>
    Public Property Ordem_Total_Cliente As String
        Get
            Return _Ordem_Total_Cliente
        End Get
        Set(value As String)
            SetProperty(_Ordem_Total_Cliente, value)
        End Set
    End Property

    ''' <summary>Each customer on a page of its own (Analitico).</summary>
    Public Property Quebra_Pagina As Boolean
        Get
            Return _Quebra_Pagina
        End Get
        Set(value As Boolean)
            SetProperty(_Quebra_Pagina, value)
        End Set
    End Property

    ''' <summary>The period is required; a branch typed must exist.</summary>
    Public Sub Validar()
        Validar_Periodo()
        If Chave_Filtro(Detalhe_Filial) = 0 AndAlso Convert.ToString(Detalhe_Filial.Valor_Chave).Trim() <> "" Then
            Throw New Campo_Incorreto("Filial Acesso", "Filial não encontrada.")
        End If
    End Sub

    ''' <summary>
    ''' The tab account entries made in the period of the branch, customer, the customers of the class (Clientes) and
    ''' the sellers chosen (the first seller of the entry for Vendedor1, its second for Vendedor2).
    ''' </summary>
    Public Function Monta_Query(Lancamentos As IQueryable(Of View_Financeiro_Contas_Busca_Conta_Caderno), Clientes As IQueryable(Of Cli_For)) As IQueryable(Of View_Financeiro_Contas_Busca_Conta_Caderno)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente), Classe = Chave_Filtro(Detalhe_Classe_Cliente)
        Dim Vendedor1 = Chave_Filtro(Detalhe_Vendedor1), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2)
        Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        Dim Consulta = Lancamentos.Where(Function(L) L.Data_Emissao >= De AndAlso L.Data_Emissao < Ate AndAlso
                                                     (Filial = 0 OrElse L.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse L.Ordem_Cli_For = Cliente) AndAlso
                                                     (Vendedor1 = 0 OrElse L.Ordem_Vendedor1 = Vendedor1) AndAlso (Vendedor2 = 0 OrElse L.Ordem_Vendedor2 = Vendedor2))
        If Classe <> 0 Then Consulta = Consulta.Where(Function(L) Clientes.Any(Function(C) C.Ordem = L.Ordem_Cli_For AndAlso C.Ordem_Classe = Classe))
        Return Consulta
    End Function

    ''' <summary>
    ''' The lines of the report: each entry under its customer (Clientes by Ordem: code and name), the customers in the
    ''' order chosen (Ordem) and their entries by date; a return counts against the account.
    ''' </summary>
    Public Function Montar_Linhas(Lancamentos As IEnumerable(Of View_Financeiro_Contas_Busca_Conta_Caderno), Clientes As IDictionary(Of Integer, Cli_For)) As List(Of Linha_Conta_Cliente)
        Dim Linhas = Lancamentos.Select(Function(L)
                                            Dim Pessoa As Cli_For = Nothing
                                            Clientes.TryGetValue(L.Ordem_Cli_For, Pessoa)
                                            Dim Sinal = If(L.Tipo_Operacao = "E", -1D, 1D)
                                            Return New Linha_Conta_Cliente With {
                                                .Codigo_Cliente = If(Pessoa Is Nothing, "", Pessoa.Codigo), .Nome_Cliente = If(Pessoa Is Nothing, "", Pessoa.Nome),
                                                .Cliente = If(Pessoa Is Nothing, "", Pessoa.Codigo & " - " & Pessoa.Nome),
                                                .Data_Emissao = L.Data_Emissao, .Sequencia = L.Codigo_Sequencia, .Descricao = L.Descricao,
                                                .Operacao = If(L.Tipo_Operacao = "E", "Devolução", "Compra"), .Valor = Sinal * L.Valor_Base,
                                                .Valor_Pago = Sinal * L.Valor_Pago, .Data_Pagamento = L.Data_Pagamento,
                                                .Saldo = Classe_Financeiro_Conta_Caderno_v2.Saldo({L})}
                                        End Function)
        Dim Por_Cliente = If(Ordem = Ordem_Codigo, Linhas.OrderBy(Function(L) L.Codigo_Cliente), Linhas.OrderBy(Function(L) L.Nome_Cliente))
        Return Por_Cliente.ThenBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data_Emissao).ToList()
    End Function

    ''' <summary>One line per customer of the entries: purchases, returns, what was paid and the balance, in the order chosen (Ordem_Total_Cliente).</summary>
    Public Function Totalizar(Linhas As IEnumerable(Of Linha_Conta_Cliente)) As List(Of Linha_Conta_Cliente_Total)
        Dim Totais = (From L In Linhas Group L By L.Codigo_Cliente, L.Nome_Cliente Into Do_Cliente = Group
                      Select New Linha_Conta_Cliente_Total With {
                          .Codigo_Cliente = Codigo_Cliente, .Nome_Cliente = Nome_Cliente,
                          .Compras = Do_Cliente.Where(Function(X) X.Valor > 0).Sum(Function(X) X.Valor),
                          .Devolucoes = -Do_Cliente.Where(Function(X) X.Valor < 0).Sum(Function(X) X.Valor),
                          .Valor_Pago = Do_Cliente.Sum(Function(X) Math.Abs(X.Valor_Pago)),
                          .Saldo = Do_Cliente.Sum(Function(X) X.Saldo)}).ToList()
        Select Case Ordem_Total_Cliente
            Case Ordem_Codigo : Return Totais.OrderBy(Function(T) T.Codigo_Cliente).ToList()
            Case Ordem_Maior_Saldo : Return Totais.OrderByDescending(Function(T) T.Saldo).ThenBy(Function(T) T.Nome_Cliente).ToList()
            Case Ordem_Menor_Saldo : Return Totais.OrderBy(Function(T) T.Saldo).ThenBy(Function(T) T.Nome_Cliente).ToList()
            Case Else : Return Totais.OrderBy(Function(T) T.Nome_Cliente).ToList()
        End Select
    End Function

    ''' <summary>Validates the filters and reads the entries; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Conta_Caderno()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lancamentos = Monta_Query(Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)().AsNoTracking(), Contexto.Set(Of Cli_For)()).ToList()
                Dim Ordens = Lancamentos.Select(Function(L) L.Ordem_Cli_For).Distinct().ToList()
                Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
                Lista = Montar_Linhas(Lancamentos, Clientes)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the entries read: each under its customer with the customer's totals, or one line per customer.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Conta Cliente" & If(Sintetico, " (Sintético)", ""))
        Dim Linhas As IEnumerable = Lista
        If Sintetico Then
            Layout.Coluna("Codigo_Cliente", "Código").Coluna("Nome_Cliente", "Cliente").Coluna("Compras", "Compras", "N2", True).
                Coluna("Devolucoes", "Devoluções", "N2", True).Coluna("Valor_Pago", "Pago", "N2", True).Coluna("Saldo", "Saldo", "N2", True)
            Linhas = Totalizar(Lista)
        Else
            Layout.Campo_Grupo = "Cliente"
            Layout.Titulo_Grupo = "Cliente: "
            Layout.Quebrar_Pagina = Quebra_Pagina
            Layout.Coluna("Data_Emissao", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Sequência").Coluna("Descricao", "Descrição").
                Coluna("Operacao", "Operação").Coluna("Valor", "Valor", "N2", True).Coluna("Valor_Pago", "Pago", "N2", True).
                Coluna("Data_Pagamento", "Pagamento", "dd/MM/yyyy").Coluna("Saldo", "Saldo", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Classe de Cliente", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor1.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
