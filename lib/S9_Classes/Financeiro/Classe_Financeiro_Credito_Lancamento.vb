Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The entries of a customer's/supplier's credit with the company (screen DockedScreen and the credit screens of the
''' sale, order and service order). An entry paid by the customer (Pagamento_Cliente_Para_Empresa) adds to the credit:
''' it makes an open payable account of the value, which the company owes the customer. An entry given back
''' (Retirada_Empresa_Para_Cliente) takes from the credit: the oldest open credit accounts of the customer are
''' settled by the value, never more than the credit open. The credit open is the open part of those accounts.
''' </summary>
Public Class Classe_Financeiro_Credito_Lancamento
    Inherits S9Classe_Dados(Of View_Financeiro_Credito)

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, View_Financeiro_Credito)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, View_Financeiro_Credito)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3, View_Financeiro_Credito)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Acao_Valor_Movimentado As Credito_Fornecedor_Acao_Valor_Movimentado = Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa
    Public Property Acao_Valor_Movimentado As Credito_Fornecedor_Acao_Valor_Movimentado
        Get
            Return _Acao_Valor_Movimentado
        End Get
        Set(value As Credito_Fornecedor_Acao_Valor_Movimentado)
            SetProperty(_Acao_Valor_Movimentado, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The filters of the search panel (CreditEntrySearchScreen), applied with the customer and branch chosen.</summary>
    Public ReadOnly Property Filtro_Busca As New Classe_Financeiro_Credito_Lancamento_Filtro

    ''' <summary>The credit is the company's with a supplier (the supplier screens): the search has no employee filter.</summary>
    Public Property Credito_Empresa_Com_Fornecedor As Boolean

    ''' <summary>Raised when a search finds no entry.</summary>
    Public Event Pesquisa_Cancelada()

    ''' <summary>Searches the entries of the filters (Filtro_Busca.Validar first); Pesquisa_Cancelada tells that none was found.</summary>
    Public Overrides Sub Pesquisar()
        Filtro_Busca.Validar()
        MyBase.Pesquisar()
        If Lista Is Nothing OrElse Lista.Count = 0 Then RaiseEvent Pesquisa_Cancelada()
    End Sub

    ''' <summary>The number of the service order the entry is a deposit of (screens of the service orders).</summary>
    Public Property Numero_Ordem_Servico As String = ""

    ''' <summary>The entry is described by its service order: left blank, its description names the order (Numero_Ordem_Servico).</summary>
    Public Property Descricao_Ordem_Servico As Boolean

    ''' <summary>
    ''' A new entry of today, posted to the credit account already chosen (the points converted into credit choose it
    ''' before) or, with none, to the fixed credit account of customers and suppliers (the sale's and service order's
    ''' credit screens set their own after it).
    ''' </summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Data = Date.Today
        If String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Plano_Contas3.Valor_Chave)) Then
            Detalhe_Plano_Contas3.Valor_Chave = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_Cli_For)
        End If
    End Sub

    ''' <summary>The credit entries of the customer chosen (every customer when none) and of the branch chosen, that pass Filtro_Busca, latest first.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Cli_For = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cli_For)
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        Return Filtro_Busca.Filtrar(Contexto_Pesquisa.Set(Of View_Financeiro_Credito)()).
            Where(Function(V) (Cli_For = 0 OrElse V.Ordem_Cli_For = Cli_For) AndAlso (Filial = 0 OrElse V.Ordem_Filial = Filial)).
            OrderByDescending(Function(V) V.Data).ThenByDescending(Function(V) V.Ordem)
    End Function

    ''' <summary>
    ''' The open credit accounts of the customer Ordem_Cli_For, oldest first: payables (his credit with the company), or
    ''' receivables with Tipo Receber (the company's credit with the supplier).
    ''' </summary>
    Public Shared Function Contas_Credito_Abertas(Contas As IQueryable(Of Financeiro_Contas), Entradas As IQueryable(Of View_Financeiro_Credito), Ordem_Cli_For As Integer,
                                                  Optional Tipo As Pagar_Receber = Pagar_Receber.Pagar) As List(Of Financeiro_Contas)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Return (From V In Entradas Join C In Contas On V.Ordem_Financeiro_Contas Equals C.Ordem
                Where V.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Situacao = Aberto AndAlso C.Pagar_Receber = Pagar
                Order By C.Data_Emissao, C.Ordem Select C).Distinct().ToList().OrderBy(Function(C) C.Data_Emissao).ThenBy(Function(C) C.Ordem).ToList()
    End Function

    ''' <summary>
    ''' An open credit account of Valor of Ordem_Cli_For at the branch Ordem_Filial, under the plan of accounts given, issued
    ''' and due on Data: payable (Tipo Pagar: the customer's credit with the company) or receivable (Receber: the
    ''' company's credit with the supplier).
    ''' </summary>
    Public Shared Function Conta_Credito(Tipo As Pagar_Receber, Valor As Decimal, Ordem_Plano_Contas3 As Integer, Ordem_Cli_For As Integer,
                                         Ordem_Filial As Integer, Data As Date, Descricao As String) As Financeiro_Contas
        Return New Financeiro_Contas With {
            .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
            .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto),
            .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Financeiro_Credito_Cliente),
            .Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Ordem_Cli_For, .Ordem_Plano_Contas3 = Ordem_Plano_Contas3,
            .Data_Emissao = Data, .Data_Vencimento = Data, .Descricao = Descricao, .Valor_Base = Valor, .Valor_Total = Valor}
    End Function

    ''' <summary>
    ''' Pays Valor into the accounts given, in their order: each takes into its Valor_Pago as much of what is left as it
    ''' has open (Valor_Total - Valor_Pago), until nothing is left. Returns each account paid with the part it took.
    ''' </summary>
    Public Shared Function Repartir_Valor(Contas As IEnumerable(Of Financeiro_Contas), Valor As Decimal) As List(Of (Conta As Financeiro_Contas, Parte As Decimal))
        Dim Partes As New List(Of (Conta As Financeiro_Contas, Parte As Decimal))
        Dim Resta = Valor
        For Each Conta In Contas
            If Resta <= 0 Then Exit For
            Dim Parte = Math.Min(Resta, Conta.Valor_Total - Conta.Valor_Pago)
            If Parte <= 0 Then Continue For
            Conta.Valor_Pago += Parte
            Resta -= Parte
            Partes.Add((Conta, Parte))
        Next
        Return Partes
    End Function

    ''' <summary>
    ''' Takes Valor from the open credit accounts given, oldest first (Repartir_Valor): each is paid as far as the value
    ''' goes and settled when paid in full. Raises Campo_Incorreto (Valor) when the credit open is less than the value.
    ''' Returns each account touched with the part taken from it.
    ''' </summary>
    Public Shared Function Retirar_Credito_Partes(Abertas As IList(Of Financeiro_Contas), Valor As Decimal, Data As Date) As List(Of (Conta As Financeiro_Contas, Parte As Decimal))
        Dim Saldo = Abertas.Sum(Function(C) C.Valor_Total - C.Valor_Pago)
        If Valor > Saldo Then Throw New Campo_Incorreto("Valor", "O crédito em aberto (" & Saldo.ToString("N2") & ") é menor que o valor a retirar.")
        Dim Partes = Repartir_Valor(Abertas, Valor)
        For Each Conta In Partes.Select(Function(P) P.Conta)
            If Conta.Valor_Pago >= Conta.Valor_Total Then
                Conta.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
                Conta.Data_Pagamento = Data
            End If
        Next
        Return Partes
    End Function

    ''' <summary>Takes Valor from the open credit accounts given (Retirar_Credito_Partes); returns the first account touched.</summary>
    Public Shared Function Retirar_Credito(Abertas As IList(Of Financeiro_Contas), Valor As Decimal, Data As Date) As Financeiro_Contas
        Return Retirar_Credito_Partes(Abertas, Valor, Data).Select(Function(P) P.Conta).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Writes the entry: its branch, customer and credit account (plan of accounts) are required and its value must
    ''' be above zero; the account it makes (or the credit accounts it settles) are written with it.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing Then Throw New Campo_Obrigatorio_Branco("Conta")
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
        Dim Cli_For = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Cli_For)
        Dim Plano = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Plano_Contas3)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Cli_For")
        If Plano = 0 Then Throw New Campo_Obrigatorio_Branco("Plano")
        If Linha.Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Linha.Ordem <> 0 Then Throw New Campo_Incorreto("Conta", "Um lançamento de crédito gravado não pode ser alterado.")

        If Descricao_Ordem_Servico AndAlso String.IsNullOrWhiteSpace(Linha.Descricao) AndAlso Not String.IsNullOrWhiteSpace(Numero_Ordem_Servico) Then
            Linha.Descricao = "Referente à OS " & Numero_Ordem_Servico
        End If
        Dim Data As Date = If(Linha.Data, Date.Today)
        Linha.Ordem_Filial = Filial
        Linha.Ordem_Cli_For = Cli_For
        Linha.Acao = CInt(Acao_Valor_Movimentado).ToString()

        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Acao_Valor_Movimentado = Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa Then
                Dim Conta = Conta_Credito(Pagar_Receber.Pagar, Linha.Valor, Plano, Cli_For, Filial, Data, Linha.Descricao)
                Contexto.Set(Of Financeiro_Contas)().Add(Conta)
                Contexto.SaveChanges()
                Linha.Ordem_Financeiro_Contas = Conta.Ordem
            Else
                Dim Abertas = Contas_Credito_Abertas(Contexto.Set(Of Financeiro_Contas)(), Contexto.Set(Of View_Financeiro_Credito)(), Cli_For)
                Dim Primeira = Retirar_Credito(Abertas, Linha.Valor, Data)
                Contexto.SaveChanges()
                Linha.Ordem_Financeiro_Contas = If(Primeira Is Nothing, 0, Primeira.Ordem)
            End If
        End Using
        MyBase.Gravar_Linha()
    End Sub

End Class
