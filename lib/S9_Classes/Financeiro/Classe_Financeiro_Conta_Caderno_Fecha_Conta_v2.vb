Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The close of the customers' tab accounts (screen Tela_Conta_Caderno_Fecha_Conta): the branch, seller and customer
''' (Filtro, with the price table), the purchase period, the closing day (the screen's when no customer is chosen,
''' Data_Type_Fechamento 2; the customer's own otherwise, 1), and what the close makes: the receivables (Gerar_Receber,
''' due on Vencimento), their description, chart of accounts and kind, the exit of the bank account (Gerar_Saida) and
''' the exit operation. The chart of accounts, operation and bank account start from the settings (Configuracoes).
''' Fechar_Contas closes them, listing each customer's close in Lista_Fechamentos.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Filtro As New Classe_Financeiro_Conta_Caderno_Filtro_v2
    Public ReadOnly Property Configuracoes As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_Configuracoes

    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacoes As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        AddHandler Filtro.Detalhe_Cli_For.Valor_SalvarChanged, Sub()
                                                                   Envia_Propriedade_Alterada("Cliente_ID")
                                                                   Oferecer_Vencimento()
                                                               End Sub
        Carregar_Configuracoes()
    End Sub

    Private _ComboBoxItens_Tabela_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from, by name.</summary>
    Public ReadOnly Property ComboBoxItens_Tabela_Preco As List(Of Tabelas_Preco)
        Get
            If _ComboBoxItens_Tabela_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    _ComboBoxItens_Tabela_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
                End Using
            End If
            Return _ComboBoxItens_Tabela_Preco
        End Get
    End Property

    ''' <summary>The kinds of receivable the close may make.</summary>
    Public ReadOnly Property ComboBoxItensTipo_Parcelamento As Tipos_Conta() = {Tipos_Conta.Carteira, Tipos_Conta.Boleto, Tipos_Conta.Carne, Tipos_Conta.Cheque, Tipos_Conta.Duplicata}

    ''' <summary>The customer chosen (his Ordem), Nothing when none.</summary>
    Public ReadOnly Property Cliente_ID As Integer?
        Get
            Dim Ordem = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Filtro.Detalhe_Cli_For)
            Return If(Ordem = 0, Nothing, CType(Ordem, Integer?))
        End Get
    End Property

    Private _Data_Compras_De As Date?
    Public Property Data_Compras_De As Date?
        Get
            Return _Data_Compras_De
        End Get
        Set(value As Date?)
            SetProperty(_Data_Compras_De, value)
        End Set
    End Property

    Private _Data_Compras_Ate As Date?
    Public Property Data_Compras_Ate As Date?
        Get
            Return _Data_Compras_Ate
        End Get
        Set(value As Date?)
            SetProperty(_Data_Compras_Ate, value)
            Oferecer_Vencimento()
        End Set
    End Property

    Private _Dia_Fechamento_Conta As Integer?
    Public Property Dia_Fechamento_Conta As Integer?
        Get
            Return _Dia_Fechamento_Conta
        End Get
        Set(value As Integer?)
            SetProperty(_Dia_Fechamento_Conta, value)
            Oferecer_Vencimento()
        End Set
    End Property

    ''' <summary>
    ''' The due date the closing day gives, which the screen offers as the receivables' (Vencimento): the customer's own
    ''' day (Cli_For.Conta_Fecha_Dia, read again when the search's choice left only his key) when one is chosen, else the
    ''' day typed, in the month after the period's end; nothing changes without a day or an end.
    ''' </summary>
    Private Sub Oferecer_Vencimento()
        Dim Cliente = Filtro.Detalhe_Cli_For.Linha_Detalhe
        If Cliente_ID.HasValue AndAlso (Cliente Is Nothing OrElse Cliente.Ordem <> Cliente_ID.Value) Then Cliente = Filtro.Detalhe_Cli_For.Buscar("Ordem", Cliente_ID.Value)
        Dim Dia = If(Cliente_ID.HasValue, If(Cliente Is Nothing OrElse Cliente.Conta_Fecha_Dia <= 0, Nothing, CType(Cliente.Conta_Fecha_Dia, Integer?)), Dia_Fechamento_Conta)
        If Dia.HasValue AndAlso Data_Compras_Ate.HasValue Then Vencimento = Vencimento_Do_Dia(Data_Compras_Ate.Value, Dia.Value)
    End Sub

    ''' <summary>The closing day Dia of the month after Fim (the month's last day when it has fewer).</summary>
    Public Shared Function Vencimento_Do_Dia(Fim As Date, Dia As Integer) As Date
        Dim Mes = Fim.AddMonths(1)
        Return New Date(Mes.Year, Mes.Month, Math.Max(1, Math.Min(Dia, Date.DaysInMonth(Mes.Year, Mes.Month))))
    End Function

    ''' <summary>1: the customer's own closing day; 2: the day chosen on the screen.</summary>
    Public Property Data_Type_Fechamento As Integer

    Private _Gerar_Receber As Boolean
    Public Property Gerar_Receber As Boolean
        Get
            Return _Gerar_Receber
        End Get
        Set(value As Boolean)
            SetProperty(_Gerar_Receber, value)
        End Set
    End Property

    Private _Vencimento As Date?
    Public Property Vencimento As Date?
        Get
            Return _Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Vencimento, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Tipo_Parcelamento As Tipos_Conta?
    Public Property Tipo_Parcelamento As Tipos_Conta?
        Get
            Return _Tipo_Parcelamento
        End Get
        Set(value As Tipos_Conta?)
            SetProperty(_Tipo_Parcelamento, value)
        End Set
    End Property

    Public Property Gerar_Saida As Boolean

    Public ReadOnly Property Plano3_Codigo As Object
        Get
            Return If(Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Plano_Contas3) = 0, Nothing, Detalhe_Plano_Contas3.Valor_Chave)
        End Get
    End Property

    Public ReadOnly Property Conta_Bancaria As Object
        Get
            Return If(Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Conta_Bancaria) = 0, Nothing, Detalhe_Conta_Bancaria.Valor_Chave)
        End Get
    End Property

    Public ReadOnly Property Operacao_Codigo As Object
        Get
            Return If(Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacoes) = 0, Nothing, Detalhe_Operacoes.Valor_Chave)
        End Get
    End Property

    Private _Lista_Fechamentos As New List(Of Linha_Fechamento_Conta_Caderno)
    ''' <summary>The customers' accounts closed by the last close.</summary>
    Public Property Lista_Fechamentos As List(Of Linha_Fechamento_Conta_Caderno)
        Get
            Return _Lista_Fechamentos
        End Get
        Set(value As List(Of Linha_Fechamento_Conta_Caderno))
            SetProperty(_Lista_Fechamentos, value)
        End Set
    End Property

    ''' <summary>
    ''' Closes the tab accounts of the filters: the open entries bought in the period (Data_Compras_De to Data_Compras_Ate)
    ''' are valued at the price table chosen and closed by each customer (Fechar, with the customers' own closing days),
    ''' in one save: the receivables and bank entries of the options ticked (a receivable paid into the bank keeps its
    ''' entry, Ordem_Lancamento_Bancario), and with Gerar_Saida each customer's exit movement (Gravar_Saida); the customers
    ''' closed go to Lista_Fechamentos.
    ''' </summary>
    Public Sub Fechar_Contas()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim De = Data_Compras_De.Value.Date, Ate = Data_Compras_Ate.Value.Date.AddDays(1)
        Dim Tabela = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Filtro.Detalhe_Tabela_Preco)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID), Transacao = Contexto.Database.BeginTransaction()
            Dim Lancamentos = Filtro.Filtrar(Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)()).
                Where(Function(L) L.Situacao = Aberto AndAlso L.Data_Emissao >= De AndAlso L.Data_Emissao < Ate).ToList()
            Dim Produtos = Lancamentos.Select(Function(L) L.Ordem_Prod_Serv).Where(Function(P) P <> 0).Distinct().ToList()
            Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Tabela_Preco = Tabela AndAlso Produtos.Contains(P.Ordem_Prod_Serv)).
                ToList().GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
            Dim Ordens_Clientes = Lancamentos.Select(Function(L) L.Ordem_Cli_For).Distinct().ToList()
            Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens_Clientes.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
            Dim Contas = Fechar(Lancamentos, Precos, Date.Today, Clientes.ToDictionary(Function(C) C.Key, Function(C) C.Value.Conta_Fecha_Dia))
            Contexto.Set(Of Financeiro_Contas)().AddRange(Contas)
            Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().AddRange(Lancamentos_Bancarios)
            Contexto.SaveChanges()
            If Gerar_Receber AndAlso Gerar_Saida Then
                For I = 0 To Fechamentos.Count - 1
                    Fechamentos(I).Ordem_Lancamento_Bancario = Lancamentos_Bancarios(I).Ordem
                Next
                Contexto.SaveChanges()
            End If
            Dim Do_Cliente = Lancamentos.ToLookup(Function(L) L.Ordem_Cli_For)
            If Gerar_Saida Then
                Dim Ordem_Operacao = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacoes)
                Dim Tipo = Contexto.Set(Of Operacoes)().AsNoTracking().Where(Function(O) O.Ordem = Ordem_Operacao).Select(Function(O) O.Tipo).FirstOrDefault()
                For Each Fechamento In Fechamentos
                    Gravar_Saida(Contexto, Fechamento, Ordem_Operacao, Tipo, Do_Cliente(Fechamento.Ordem_Cli_For).ToList())
                Next
            End If
            Transacao.Commit()
            Lista_Fechamentos = Fechamentos.Select(Function(C) New Linha_Fechamento_Conta_Caderno With {
                .Cliente_Codigo = If(Clientes.ContainsKey(C.Ordem_Cli_For), Clientes(C.Ordem_Cli_For).Codigo, ""),
                .Cliente_Nome = If(Clientes.ContainsKey(C.Ordem_Cli_For), Clientes(C.Ordem_Cli_For).Nome, ""),
                .Conta_Cliente_Codigo = C.Ordem.ToString(), .Conta_Cliente_Ordem = C.Ordem, .Total_Valor_Conta = C.Valor_Total,
                .Total_Peso_Conta = Do_Cliente(C.Ordem_Cli_For).Sum(Function(L) If(L.Tipo_Operacao = "E", -1D, 1D) * L.Qtde_Base)}).ToList()
        End Using
    End Sub

    ''' <summary>Each customer's close of the last Fechar: the account of his balance (written as his receivable when Gerar_Receber).</summary>
    Public ReadOnly Property Fechamentos As New List(Of Financeiro_Contas)
    ''' <summary>The bank entries of the last Fechar (Gerar_Saida): each close paid into the bank account chosen.</summary>
    Public ReadOnly Property Lancamentos_Bancarios As New List(Of Financeiro_Contas_Bancarias_Lancamentos)

    ''' <summary>
    ''' Closes the open entries given, one close a customer (Fechamentos): the entries of a product with a price in Precos
    ''' are valued at it first (Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2.Atualizar_Valor); the close is of
    ''' what they leave open (Classe_Financeiro_Conta_Caderno_v2.Saldo), of the kind, chart of accounts and description
    ''' chosen, due on Vencimento (else on the closing day, the screen's or, Data_Type_Fechamento 1, the customer's own in
    ''' Dias_Clientes, of the month after the period: Vencimento_Do_Dia; else at the period's end). The entries are paid in
    ''' full on Data and closed; a customer whose balance is not above zero is not closed. Returns the closes as receivables
    ''' when Gerar_Receber (none otherwise); with Gerar_Saida each close is paid into the bank account chosen
    ''' (Lancamentos_Bancarios), so its receivable is received on Data.
    ''' </summary>
    Public Function Fechar(Lancamentos As IList(Of View_Financeiro_Contas_Busca_Conta_Caderno), Precos As IDictionary(Of Integer, Decimal), Data As Date,
                           Optional Dias_Clientes As IDictionary(Of Integer, Integer) = Nothing) As List(Of Financeiro_Contas)
        Fechamentos.Clear()
        Lancamentos_Bancarios.Clear()
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Plano = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Plano_Contas3)
        Dim Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Tipo_Parcelamento, Tipos_Conta.Carteira))
        Dim Fim = If(Data_Compras_Ate, Data).Date
        For Each Cliente In Lancamentos.GroupBy(Function(L) L.Ordem_Cli_For)
            For Each Lancamento In Cliente.Where(Function(L) Precos.ContainsKey(L.Ordem_Prod_Serv))
                Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2.Atualizar_Valor(Lancamento, Precos(Lancamento.Ordem_Prod_Serv))
            Next
            Dim Valor = Classe_Financeiro_Conta_Caderno_v2.Saldo(Cliente)
            If Valor <= 0 Then Continue For
            Dim Dia = If(Data_Type_Fechamento = 1, If(Dias_Clientes IsNot Nothing AndAlso Dias_Clientes.ContainsKey(Cliente.Key) AndAlso Dias_Clientes(Cliente.Key) > 0,
                                                       Dias_Clientes(Cliente.Key), CType(Nothing, Integer?)), Dia_Fechamento_Conta)
            Dim Vence As Date = If(Vencimento, If(Dia.HasValue, Vencimento_Do_Dia(Fim, Dia.Value), Fim))
            Fechamentos.Add(New Financeiro_Contas With {
                .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber),
                .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto),
                .Tipo = Tipo, .Tipo_Conta = Tipo, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Conta_Caderno),
                .Ordem_Cli_For = Cliente.Key, .Ordem_Filial = Cliente.First().Ordem_Filial, .Ordem_Plano_Contas3 = Plano,
                .Ordem_Vendedor1 = Cliente.First().Ordem_Vendedor1, .Descricao = Descricao,
                .Data_Emissao = Data, .Data_Vencimento = Vence, .Valor_Base = Valor, .Valor_Total = Valor})
            If Gerar_Saida Then
                Dim Fechamento = Fechamentos.Last()
                Fechamento.Situacao = Efetivada
                Fechamento.Valor_Pago = Valor
                Fechamento.Valor_Total_Cobrado = Valor
                Fechamento.Data_Pagamento = Data
                Lancamentos_Bancarios.Add(New Financeiro_Contas_Bancarias_Lancamentos With {
                    .Ordem_Conta_Bancaria = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Conta_Bancaria), .Ordem_Filial = Cliente.First().Ordem_Filial,
                    .Ordem_Cli_For = Cliente.Key, .Data_Emissao = Data, .Data_Gravacao = Date.Now, .Descricao = Descricao, .Valor = Valor,
                    .Credito_Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito), .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Conta_Caderno)})
            End If
            For Each Lancamento In Cliente
                Lancamento.Valor_Pago = Lancamento.Valor_Base
                Lancamento.Qtde_Paga = Lancamento.Qtde_Base
                Lancamento.Data_Pagamento = Data
                Lancamento.Situacao = Efetivada
            Next
        Next
        Return If(Gerar_Receber, Fechamentos.ToList(), New List(Of Financeiro_Contas))
    End Function

    ''' <summary>
    ''' The exit movement of a customer's close (Fechamento) under the operation chosen (Ordem_Operacao, of kind Tipo), of
    ''' the close's value and with the entries' products and quantities (returns taken off) at their closed values as its
    ''' items; not effected in stock (the goods left with the entries), numbered and with its search row as every movement's, and the
    ''' close's receivable (when written) as its financial part.
    ''' </summary>
    Private Sub Gravar_Saida(Contexto As S9DbContext, Fechamento As Financeiro_Contas, Ordem_Operacao As Integer, Tipo As String,
                             Lancamentos As IList(Of View_Financeiro_Contas_Busca_Conta_Caderno))
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Operacao.Saida))
        Dim Movimento As New Movimento With {.Ordem_Filial = Fechamento.Ordem_Filial, .Ordem_Cli_For = Fechamento.Ordem_Cli_For, .Ordem_Vendedor1 = Fechamento.Ordem_Vendedor1,
                                             .Sequencia = Classe_Movimento.Proxima_Sequencia(Contexto.Set(Of Movimento)(), Fechamento.Ordem_Filial),
                                             .Data = Fechamento.Data_Emissao, .Efetivado_Estoque = False, .Efetivado_Financeiro = Gerar_Receber, .Entrada_Saida = Saida, .Tipo_Operacao = Tipo,
                                             .Ordem_Financeiro = If(Gerar_Receber, Fechamento.Ordem, 0), .Observacao = Descricao,
                                             .Preco_Total_Prod = Fechamento.Valor_Total, .Preco_Final_Somado = Fechamento.Valor_Total}
        ' The receivable heads the movement's accounts, as a movement's accounts are joined to it.
        If Gerar_Receber Then Fechamento.Ordem_Pai = Fechamento.Ordem
        Contexto.Set(Of Movimento)().Add(Movimento)
        Contexto.SaveChanges()
        Dim Pesquisa = View_Movimento_Pesquisa.Do_Movimento(Movimento)
        Pesquisa.Ordem_Operacao = Ordem_Operacao
        Contexto.Set(Of View_Movimento_Pesquisa)().Add(Pesquisa)
        For Each Produto In Lancamentos.Where(Function(L) L.Ordem_Prod_Serv <> 0).GroupBy(Function(L) L.Ordem_Prod_Serv)
            Dim Quantidade = Produto.Sum(Function(L) If(L.Tipo_Operacao = "E", -1D, 1D) * L.Qtde_Base)
            Dim Total = Produto.Sum(Function(L) If(L.Tipo_Operacao = "E", -1D, 1D) * L.Valor_Base)
            If Quantidade <= 0 Then Continue For
            Contexto.Set(Of View_Movimento_Prod_Serv)().Add(New View_Movimento_Prod_Serv With {
                .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Produto.Key, .Codigo = Produto.First().Prod_Serv_Codigo, .Nome = Produto.First().Descricao,
                .Quantidade = Quantidade, .Preco_Unitario = Math.Round(Total / Quantidade, 2), .Preco_Total = Total, .Preco_Total_Com_Desconto = Total})
        Next
        Contexto.SaveChanges()
    End Sub

    ''' <summary>Puts the chart of accounts, operation and bank account of the settings into the close.</summary>
    Public Sub Carregar_Configuracoes()
        Copiar(Configuracoes.Detalhe_Plano_Contas3, Detalhe_Plano_Contas3)
        Copiar(Configuracoes.Detalhe_Operacao_Saida, Detalhe_Operacoes)
        Copiar(Configuracoes.Detalhe_Conta_Bancaria, Detalhe_Conta_Bancaria)
    End Sub

    Private Shared Sub Copiar(De As Detalhes_Sub_Tabela, Para As Detalhes_Sub_Tabela)
        Para.Desabilita_Buscas = True
        Para.Valor_Salvar = De.Valor_Salvar
        Para.Valor_Chave = De.Valor_Chave
        Para.Valor_Detalhe = De.Valor_Detalhe
        Para.Desabilita_Buscas = False
    End Sub

    ''' <summary>Clears the filters and fields; the chart of accounts, operation and bank account go back to the settings'.</summary>
    Public Sub Limpar_Campos()
        Filtro.Limpar_Propriedades()
        Envia_Propriedade_Alterada("Cliente_ID")
        Data_Compras_De = Nothing
        Data_Compras_Ate = Nothing
        Dia_Fechamento_Conta = Nothing
        Gerar_Receber = False
        Vencimento = Nothing
        Descricao = Nothing
        Tipo_Parcelamento = Nothing
        Gerar_Saida = False
        Carregar_Configuracoes()
    End Sub

End Class
