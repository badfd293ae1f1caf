Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The information screen of a customer / supplier (Tela_Informacoes), read only: the row with its photo and credit
''' limit, its sales and entries (each item, per movement, per month), its service orders, its payable and receivable
''' accounts (Financeiro_Contas) with the totals of the boxes above their lists, its account book and its credits.
''' Each list is read, in the branch its panel chose (none: every branch), when it is first asked for after the row
''' was found or the boxes were cleared.
''' </summary>
Public Class Classe_Cli_For_Informacoes
    Inherits Classe_Cli_For

    Public Sub New()
        MyBase.New(True)
        AddHandler Detalhe_Filial_Movimento.Valor_SalvarChanged, Sub() Limpar_Movimentos()
        AddHandler Detalhe_Filial_Pagar.Valor_SalvarChanged, Sub() Zerar_Valores_Quadros_Pagar()
        AddHandler Detalhe_Filial_Receber.Valor_SalvarChanged, Sub() Zerar_Valores_Quadros_Receber()
    End Sub

    ''' <summary>
    ''' Finds the row the screen was opened for: Valor is its key (Ordem), as the register that opens the screen holds
    ''' it. Only an active row with Somente_Ativos, unless Nao_Validar_Permissoes.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Long, Somente_Ativos As Boolean, Usar_Ordem As Boolean) As Boolean
        Limpar_Movimentos()
        Zerar_Valores_Quadros_Pagar()
        Zerar_Valores_Quadros_Receber()
        Dim Achou = MyBase.Acha1(Valor, Somente_Ativos AndAlso Not Nao_Validar_Permissoes, True)
        Carrega_Dados_Funcionario_Cadastrou()
        Envia_Propriedade_Alterada("Data_Hora_Cadastro")
        Return Achou
    End Function

    ''' <summary>When the row was registered, as the header shows it (read when the row is found).</summary>
    Public ReadOnly Property Data_Hora_Cadastro As Date?
        Get
            Return Data_Cadastro
        End Get
    End Property

    Private ReadOnly Property Ordem_Cli_For As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem)
        End Get
    End Property

    Private Shared Function Filial_De(Detalhe As Detalhes_Sub_Tabela(Of Filiais)) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    Private Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

#Region "Controladores"

    Private _Controlador_Crediario As S9Classe_Dados(Of Cli_For_Limite_Credito)
    ''' <summary>The credit limit of the row (Cli_For_Limite_Credito).</summary>
    Public ReadOnly Property Controlador_Crediario As S9Classe_Dados(Of Cli_For_Limite_Credito)
        Get
            If _Controlador_Crediario Is Nothing Then _Controlador_Crediario = New S9Classe_Dados(Of Cli_For_Limite_Credito)(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return _Controlador_Crediario
        End Get
    End Property

    Private _Controlador_Conta_Caderno As Classe_Financeiro_Contas_v2
    ''' <summary>The account book of the row (its receivables of the account book, Tela_De_Origem.Conta_Caderno).</summary>
    Public ReadOnly Property Controlador_Conta_Caderno As Classe_Financeiro_Contas_v2
        Get
            If _Controlador_Conta_Caderno Is Nothing Then _Controlador_Conta_Caderno = New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_De_Origem.Conta_Caderno)
            Return _Controlador_Conta_Caderno
        End Get
    End Property

    Private _Classe_Credito_Lancamento As Classe_Credito_Lancamento
    ''' <summary>The credits of the row (made by Inicializa_Credito).</summary>
    Public ReadOnly Property Classe_Credito_Lancamento As Classe_Credito_Lancamento
        Get
            Return _Classe_Credito_Lancamento
        End Get
    End Property

    ''' <summary>Makes the credits of the row, in the current branch, and reads its available balance.</summary>
    Public Sub Inicializa_Credito()
        _Classe_Credito_Lancamento = New Classe_Credito_Lancamento(Ordem_Cli_For)
        _Classe_Credito_Lancamento.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        _Classe_Credito_Lancamento.Retorna_Saldo_Disponivel(Ordem_Cli_For, Filial_De(_Classe_Credito_Lancamento.Detalhe_Filial))
        Envia_Propriedade_Alterada("Classe_Credito_Lancamento")
    End Sub

#End Region

#Region "Vendas, entradas e ordens de serviço"

    Public ReadOnly Property Detalhe_Filial_Movimento As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The sales and entries (or the service orders) of a month or of one movement: how many and their total.</summary>
    Public Class Movimento_Agrupado
        Public Property Grupo As String
        Public Property Quantidade As Integer
        Public Property Total As Decimal
    End Class

    Private _Movimentos As List(Of Movimento)
    Private _Itens As List(Of View_Movimento_Prod_Serv)
    Private _Ordens_Servico As List(Of Movimento)

    ''' <summary>The period of the sales, entries and service orders listed (a date left empty: no limit on that side).</summary>
    Public Property Data_Inicial_Movimento As Date?
    Public Property Data_Final_Movimento As Date?

    ''' <summary>Clears the movements' lists, so they are read again (in the branch and period chosen) when shown.</summary>
    Public Sub Limpar_Movimentos()
        _Movimentos = Nothing
        _Itens = Nothing
        _Ordens_Servico = Nothing
        For Each Nome In {"Lista_Movimento_Sem_Agrupamento", "Lista_Movimento_Sequencia", "Lista_Movimento_Mes_Ano", "Lista_Movimento_OS"}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub

    ''' <summary>The row's movements not deleted, in the branch and period chosen, newest first.</summary>
    Private ReadOnly Property Movimentos As List(Of Movimento)
        Get
            If _Movimentos Is Nothing Then
                Dim Cli_For = Ordem_Cli_For
                Dim Filial = Filial_De(Detalhe_Filial_Movimento)
                Dim Com_Inicio = Data_Inicial_Movimento.HasValue, Inicio = If(Data_Inicial_Movimento, Date.Today).Date
                Dim Com_Fim = Data_Final_Movimento.HasValue, Fim = If(Data_Final_Movimento, Date.Today).Date.AddDays(1)
                Using Contexto = Conectar()
                    _Movimentos = Contexto.Set(Of Movimento)().AsNoTracking().
                        Where(Function(M) M.Ordem_Cli_For = Cli_For AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso Not M.Apagado AndAlso
                                          (Not Com_Inicio OrElse M.Data >= Inicio) AndAlso (Not Com_Fim OrElse M.Data < Fim)).
                        OrderByDescending(Function(M) M.Data).ThenByDescending(Function(M) M.Sequencia).ToList()
                End Using
            End If
            Return _Movimentos
        End Get
    End Property

    ''' <summary>Every item of the row's sales and entries (the list without grouping).</summary>
    Public ReadOnly Property Lista_Movimento_Sem_Agrupamento As List(Of View_Movimento_Prod_Serv)
        Get
            If _Itens Is Nothing Then
                Dim Ordens = Movimentos.Select(Function(M) M.Ordem).ToList()
                Using Contexto = Conectar()
                    _Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                        Where(Function(I) Ordens.Contains(I.Ordem_Movimento) AndAlso Not I.Linha_Excluida).ToList()
                End Using
                _Itens = _Itens.OrderBy(Function(I) Ordens.IndexOf(I.Ordem_Movimento)).ThenBy(Function(I) I.Numero_Linha).ToList()
            End If
            Return _Itens
        End Get
    End Property

    ''' <summary>The row's sales and entries one per movement: its kind and sequence, its items and total.</summary>
    Public ReadOnly Property Lista_Movimento_Sequencia As List(Of Movimento_Agrupado)
        Get
            Return Movimentos.Select(Function(M) New Movimento_Agrupado With {
                .Grupo = If(M.Entrada_Saida, "") & " " & M.Sequencia.ToString(),
                .Quantidade = Lista_Movimento_Sem_Agrupamento.Where(Function(I) I.Ordem_Movimento = M.Ordem).Count(),
                .Total = M.Preco_Final_Somado}).ToList()
        End Get
    End Property

    ''' <summary>The row's sales and entries per month (MM/yyyy), newest month first.</summary>
    Public ReadOnly Property Lista_Movimento_Mes_Ano As List(Of Movimento_Agrupado)
        Get
            Return Agrupar_Por_Mes(Movimentos)
        End Get
    End Property

    Public Shared Function Agrupar_Por_Mes(Lista As IEnumerable(Of Movimento)) As List(Of Movimento_Agrupado)
        Return Lista.Where(Function(M) M.Data.HasValue).
            GroupBy(Function(M) New Date(M.Data.Value.Year, M.Data.Value.Month, 1)).
            OrderByDescending(Function(G) G.Key).
            Select(Function(G) New Movimento_Agrupado With {.Grupo = G.Key.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture), .Quantidade = G.Count(), .Total = G.Sum(Function(M) M.Preco_Final_Somado)}).ToList()
    End Function

    ''' <summary>The row's movements that are service orders (those with a Movimento_Ordem_Servico).</summary>
    Public ReadOnly Property Lista_Movimento_OS As List(Of Movimento)
        Get
            If _Ordens_Servico Is Nothing Then
                Dim Ordens = Movimentos.Select(Function(M) M.Ordem).ToList()
                Using Contexto = Conectar()
                    Dim Com_OS = Contexto.Set(Of Movimento_Ordem_Servico)().AsNoTracking().Where(Function(O) Ordens.Contains(O.Ordem_Movimento)).Select(Function(O) O.Ordem_Movimento).ToList()
                    _Ordens_Servico = Movimentos.Where(Function(M) Com_OS.Contains(M.Ordem)).ToList()
                End Using
            End If
            Return _Ordens_Servico
        End Get
    End Property

#End Region

#Region "Contas a pagar e a receber"

    Public ReadOnly Property Detalhe_Filial_Pagar As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Receber As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The totals the payables' boxes show (Total_Geral, Pagas, A_Pagar, Vencidas, then one per situation code).</summary>
    Public ReadOnly Property Tabela_Pagar_Valores_Tela As New Dictionary(Of String, Decimal)
    ''' <summary>The totals the receivables' boxes show (Total_Geral, Recebidas, A_Receber, Vencidas, then one per situation code).</summary>
    Public ReadOnly Property Tabela_Receber_Valores_Tela As New Dictionary(Of String, Decimal)
    ''' <summary>The receivables' totals being worked out by the last rebuild, before the boxes show them.</summary>
    Public ReadOnly Property Tabela_Temp_Receber_Valores_Tela_Em_Andamento As New Dictionary(Of String, Decimal)

    ''' <summary>
    ''' Reads into the account book (Controlador_Conta_Caderno) the row's receivables of its account book (Tela_Origem
    ''' Conta_Caderno, kept by its code) of the branch chosen there (none: every branch): all of them
    ''' (Tipo_Contas 0), those not received (1) or those to receive (2), by due date.
    ''' </summary>
    Public Sub Pesquisar_Conta_Caderno(Tipo_Contas As Integer)
        Dim Controlador = Controlador_Conta_Caderno
        Dim Cli_For = Ordem_Cli_For
        Dim Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Controlador.Detalhe_Filial)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Caderno = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Conta_Caderno)
        Dim Recebida = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Consulta = Controlador.Contexto_Lista.Set(Of Financeiro_Contas)().
            Where(Function(C) C.Ordem_Cli_For = Cli_For AndAlso C.Pagar_Receber = Receber AndAlso C.Tela_Origem = Caderno AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial))
        If Tipo_Contas = 1 Then Consulta = Consulta.Where(Function(C) C.Situacao <> Recebida)
        If Tipo_Contas = 2 Then Consulta = Consulta.Where(Function(C) C.Situacao = Aberta)
        Controlador.Executa_Pesquisa(Consulta.OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem), 1)
    End Sub

    Private _Lista_Contas_Pagar As List(Of Financeiro_Contas)
    Private _Lista_Contas_Receber As List(Of Financeiro_Contas)
    Private _Consulta_Receber As Func(Of S9DbContext, IQueryable(Of Financeiro_Contas))

    ''' <summary>The row's accounts of one kind (payables or receivables) in the branch, by due date.</summary>
    Private Function Contas(Tipo As Pagar_Receber, Filial As Integer) As Func(Of S9DbContext, IQueryable(Of Financeiro_Contas))
        Dim Cli_For = Ordem_Cli_For
        Dim Codigo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo)
        Return Function(Contexto) Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                   Where(Function(C) C.Ordem_Cli_For = Cli_For AndAlso C.Pagar_Receber = Codigo AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial)).
                   OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem)
    End Function

    Private Function Ler(Consulta As Func(Of S9DbContext, IQueryable(Of Financeiro_Contas))) As List(Of Financeiro_Contas)
        Using Contexto = Conectar()
            Return Consulta(Contexto).ToList()
        End Using
    End Function

    ''' <summary>The situation the payables' panel chose: all, paid (settled) or still to pay (open).</summary>
    Public Property Pagar_Sit_Todas As Boolean = True
    Public Property Pagar_Sit_Pagas As Boolean
    Public Property Pagar_Sit_Pagar As Boolean
    ''' <summary>Of the paid ones: all, those paid in full, those settled for less, or only those renegotiated.</summary>
    Public Property Pagar_Sit_Pagas_Todas As Boolean = True
    Public Property Pagar_Sit_Pagas_Liquidadas As Boolean
    Public Property Pagar_Sit_Pagas_Nao_Liquidadas As Boolean
    Public Property Pagar_Sit_Pagas_Somente_Renegociadas As Boolean

    ''' <summary>The situation the receivables' panel chose: all, received (settled) or still to receive (open).</summary>
    Public Property Receber_Sit_Todas As Boolean = True
    Public Property Receber_Sit_Recebidas As Boolean
    Public Property Receber_Sit_Receber As Boolean
    ''' <summary>Of the received ones: all, those paid in full, those settled for less, or only those renegotiated.</summary>
    Public Property Receber_Sit_Recebidas_Todas As Boolean = True
    Public Property Receber_Sit_Recebidas_Liquidadas As Boolean
    Public Property Receber_Sit_Recebidas_Nao_Liquidadas As Boolean
    Public Property Receber_Sit_Recebidas_Somente_Renegociadas As Boolean
    ''' <summary>The kinds of receivable ticked (none: every kind): instalments, cards, cheques.</summary>
    Public Property Receber_Tipo_Parcela As Boolean
    Public Property Receber_Tipo_Cartao As Boolean
    Public Property Receber_Tipo_Cheque As Boolean

    ''' <summary>
    ''' The accounts of the situation chosen: the settled ones (Fechadas) or the open ones (Abertas), neither: all; of
    ''' the settled ones only those paid in full (Liquidadas), those settled for less (Nao_Liquidadas) or those that came
    ''' from a renegotiation (Renegociadas), when one is chosen; then only the kinds ticked, none ticked: every kind
    ''' (Parcela: any kind that is neither a card nor a cheque).
    ''' </summary>
    Public Shared Function Filtrar_Situacao(Consulta As IQueryable(Of Financeiro_Contas), Fechadas As Boolean, Abertas As Boolean,
                                            Liquidadas As Boolean, Nao_Liquidadas As Boolean, Renegociadas As Boolean,
                                            Parcela As Boolean, Cartao As Boolean, Cheque As Boolean) As IQueryable(Of Financeiro_Contas)
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        If Abertas Then Consulta = Consulta.Where(Function(C) C.Situacao = Aberto)
        If Fechadas Then
            Consulta = Consulta.Where(Function(C) C.Situacao = Efetivada)
            If Liquidadas Then Consulta = Consulta.Where(Function(C) C.Valor_Pago >= C.Valor_Total + C.Valor_Juros + C.Valor_Multa + C.Valor_Protesto - C.Valor_Desconto)
            If Nao_Liquidadas Then Consulta = Consulta.Where(Function(C) C.Valor_Pago < C.Valor_Total + C.Valor_Juros + C.Valor_Multa + C.Valor_Protesto - C.Valor_Desconto)
            If Renegociadas Then Consulta = Consulta.Where(Function(C) If(C.Ordem_Renegociado_Agrupado, 0) <> 0)
        End If
        If Parcela OrElse Cartao OrElse Cheque Then
            Dim Cartoes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()
            Dim Cheques = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
            Consulta = Consulta.Where(Function(C) (Cartao AndAlso Cartoes.Contains(C.Tipo)) OrElse (Cheque AndAlso Cheques.Contains(C.Tipo)) OrElse
                                          (Parcela AndAlso Not Cartoes.Contains(C.Tipo) AndAlso Not Cheques.Contains(C.Tipo)))
        End If
        Return Consulta
    End Function

    ''' <summary>The row's payable accounts in the branch and situation chosen.</summary>
    Public ReadOnly Property Lista_Contas_Pagar As List(Of Financeiro_Contas)
        Get
            If _Lista_Contas_Pagar Is Nothing Then
                Dim Consulta = Contas(Pagar_Receber.Pagar, Filial_De(Detalhe_Filial_Pagar))
                Dim Pagas = Pagar_Sit_Pagas, A_Pagar = Pagar_Sit_Pagar, Liquidadas = Pagar_Sit_Pagas_Liquidadas, Nao_Liquidadas = Pagar_Sit_Pagas_Nao_Liquidadas, Renegociadas = Pagar_Sit_Pagas_Somente_Renegociadas
                _Lista_Contas_Pagar = Ler(Function(Contexto) Filtrar_Situacao(Consulta(Contexto), Pagas, A_Pagar, Liquidadas, Nao_Liquidadas, Renegociadas, False, False, False))
            End If
            Return _Lista_Contas_Pagar
        End Get
    End Property

    ''' <summary>The row's receivable accounts in the branch chosen (as the last rebuild read them).</summary>
    Public ReadOnly Property Lista_Contas_Receber As List(Of Financeiro_Contas)
        Get
            If _Lista_Contas_Receber Is Nothing Then
                If _Consulta_Receber Is Nothing Then Montar_Select_Receber()
                _Lista_Contas_Receber = Ler(_Consulta_Receber)
            End If
            Return _Lista_Contas_Receber
        End Get
    End Property

    ''' <summary>
    ''' The totals of the boxes of a list of accounts: all of them (Total_Geral, value with interest, fine and
    ''' protest fees, less discount); what was settled (Pagas_Recebidas: what was paid); what is still open (Abertas:
    ''' value less paid) and of that what is overdue at Hoje (Vencidas); then the value of each situation code
    ''' ("Situacao_" and the code).
    ''' </summary>
    Public Shared Function Totais_Contas(Lista As IEnumerable(Of Financeiro_Contas), Hoje As Date) As Dictionary(Of String, Decimal)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Totais As New Dictionary(Of String, Decimal)
        Dim Abertas = Lista.Where(Function(C) C.Situacao = Aberto).ToList()
        Totais("Total_Geral") = Lista.Sum(Function(C) Valor_Atual(C))
        Totais("Pagas_Recebidas") = Lista.Sum(Function(C) C.Valor_Pago)
        Totais("Abertas") = Abertas.Sum(Function(C) Valor_Atual(C) - C.Valor_Pago)
        Totais("Vencidas") = Abertas.Where(Function(C) C.Data_Vencimento.HasValue AndAlso C.Data_Vencimento.Value.Date < Hoje.Date).Sum(Function(C) Valor_Atual(C) - C.Valor_Pago)
        For Each Grupo In Lista.GroupBy(Function(C) If(C.Situacao, ""))
            Totais("Situacao_" & Grupo.Key) = Grupo.Sum(Function(C) Valor_Atual(C))
        Next
        Return Totais
    End Function

    Private Shared Function Valor_Atual(Conta As Financeiro_Contas) As Decimal
        Return Conta.Valor_Total + Conta.Valor_Juros + Conta.Valor_Multa + Conta.Valor_Protesto - Conta.Valor_Desconto
    End Function

    ''' <summary>Copies the totals worked out into those the boxes show.</summary>
    Public Sub Mover_Variaveis_Temp_Para_Normal(Temp As Dictionary(Of String, Decimal), Normal As Dictionary(Of String, Decimal))
        SyncLock Normal
            For Each Item In Temp
                Normal(Item.Key) = Item.Value
            Next
        End SyncLock
        Envia_Propriedade_Alterada(If(Normal Is Tabela_Pagar_Valores_Tela, "Tabela_Pagar_Valores_Tela", "Tabela_Receber_Valores_Tela"))
    End Sub

    Private Sub Copiar(Origem As Dictionary(Of String, Decimal), Destino As Dictionary(Of String, Decimal), Chaves As Func(Of String, Boolean))
        SyncLock Destino
            For Each Item In Origem.Where(Function(I) Chaves(I.Key))
                Destino(Item.Key) = Item.Value
            Next
        End SyncLock
    End Sub

    Private Function Eh_Situacao(Chave As String) As Boolean
        Return Chave.StartsWith("Situacao_")
    End Function

    ''' <summary>Clears the payables' boxes and list (read again for the branch on the next rebuild).</summary>
    Public Sub Zerar_Valores_Quadros_Pagar()
        _Lista_Contas_Pagar = Nothing
        SyncLock Tabela_Pagar_Valores_Tela
            Tabela_Pagar_Valores_Tela.Clear()
        End SyncLock
        Envia_Propriedade_Alterada("Tabela_Pagar_Valores_Tela")
        Envia_Propriedade_Alterada("Lista_Contas_Pagar")
    End Sub

    ''' <summary>Clears the receivables' boxes and list (read again for the branch on the next rebuild).</summary>
    Public Sub Zerar_Valores_Quadros_Receber()
        _Lista_Contas_Receber = Nothing
        _Consulta_Receber = Nothing
        SyncLock Tabela_Receber_Valores_Tela
            Tabela_Receber_Valores_Tela.Clear()
        End SyncLock
        SyncLock Tabela_Temp_Receber_Valores_Tela_Em_Andamento
            Tabela_Temp_Receber_Valores_Tela_Em_Andamento.Clear()
        End SyncLock
        Envia_Propriedade_Alterada("Tabela_Receber_Valores_Tela")
        Envia_Propriedade_Alterada("Lista_Contas_Receber")
    End Sub

    Private Function Totais_Pagar() As Dictionary(Of String, Decimal)
        Return Totais_Contas(Lista_Contas_Pagar, Date.Today)
    End Function

    ''' <summary>The payables' total box.</summary>
    Public Function Atualizar_Pagar_Quadro_Totais() As Task
        Return Task.Run(Sub() Mover_Variaveis_Temp_Para_Normal(Totais_Pagar().Where(Function(T) T.Key = "Total_Geral").ToDictionary(Function(T) T.Key, Function(T) T.Value), Tabela_Pagar_Valores_Tela))
    End Function

    ''' <summary>The payables' box of the totals per situation.</summary>
    Public Function Atualizar_Pagar_Quadro_Totais_Situacoes() As Task
        Return Task.Run(Sub() Mover_Variaveis_Temp_Para_Normal(Totais_Pagar().Where(Function(T) Eh_Situacao(T.Key)).ToDictionary(Function(T) T.Key, Function(T) T.Value), Tabela_Pagar_Valores_Tela))
    End Function

    ''' <summary>The payables' box of what was paid, what is to pay and what is overdue.</summary>
    Public Function Atualizar_Pagar_Quadro_Pagar_Pagas() As Task
        Return Task.Run(Sub() Mover_Variaveis_Temp_Para_Normal(Totais_Pagar().Where(Function(T) {"Pagas_Recebidas", "Abertas", "Vencidas"}.Contains(T.Key)).ToDictionary(Function(T) T.Key, Function(T) T.Value), Tabela_Pagar_Valores_Tela))
    End Function

    ''' <summary>Builds the search of the row's receivables in the branch, situation and kinds chosen.</summary>
    Public Sub Montar_Select_Receber()
        Dim Consulta = Contas(Pagar_Receber.Receber, Filial_De(Detalhe_Filial_Receber))
        Dim Recebidas = Receber_Sit_Recebidas, A_Receber = Receber_Sit_Receber, Liquidadas = Receber_Sit_Recebidas_Liquidadas, Nao_Liquidadas = Receber_Sit_Recebidas_Nao_Liquidadas, Renegociadas = Receber_Sit_Recebidas_Somente_Renegociadas
        Dim Parcela = Receber_Tipo_Parcela, Cartao = Receber_Tipo_Cartao, Cheque = Receber_Tipo_Cheque
        _Consulta_Receber = Function(Contexto) Filtrar_Situacao(Consulta(Contexto), Recebidas, A_Receber, Liquidadas, Nao_Liquidadas, Renegociadas, Parcela, Cartao, Cheque)
    End Sub

    ''' <summary>Reads the receivables of the search built (Montar_Select_Receber) into their list.</summary>
    Public Sub Montar_Tabelas()
        If _Consulta_Receber Is Nothing Then Montar_Select_Receber()
        _Lista_Contas_Receber = Ler(_Consulta_Receber)
        Envia_Propriedade_Alterada("Lista_Contas_Receber")
    End Sub

    ''' <summary>Works out the receivables' totals of the list read, for the boxes to show.</summary>
    Public Sub Tabelas_Situacao_Receber()
        Dim Totais = Totais_Contas(Lista_Contas_Receber, Date.Today)
        SyncLock Tabela_Temp_Receber_Valores_Tela_Em_Andamento
            Tabela_Temp_Receber_Valores_Tela_Em_Andamento.Clear()
            For Each Item In Totais
                Tabela_Temp_Receber_Valores_Tela_Em_Andamento(Item.Key) = Item.Value
            Next
        End SyncLock
    End Sub

    ''' <summary>The receivables' total box, from the totals worked out (Usuario: who asks).</summary>
    Public Sub Atualizar_Quadro_Total_Geral_Receber(Optional Usuario As Object = Nothing)
        Copiar(Tabela_Temp_Receber_Valores_Tela_Em_Andamento, Tabela_Receber_Valores_Tela, Function(C) C = "Total_Geral")
        Envia_Propriedade_Alterada("Tabela_Receber_Valores_Tela")
    End Sub

    ''' <summary>The receivables' box of the totals per situation, from the totals worked out.</summary>
    Public Sub Atualizar_Quadro_Totais_Situacoes_Receber(Optional Usuario As Object = Nothing)
        Copiar(Tabela_Temp_Receber_Valores_Tela_Em_Andamento, Tabela_Receber_Valores_Tela, AddressOf Eh_Situacao)
        Envia_Propriedade_Alterada("Tabela_Receber_Valores_Tela")
    End Sub

    ''' <summary>The receivables' box of what was received, what is to receive and what is overdue.</summary>
    Public Sub Atualizar_Quadro_Recebidas_Receber(Optional Usuario As Object = Nothing)
        Copiar(Tabela_Temp_Receber_Valores_Tela_Em_Andamento, Tabela_Receber_Valores_Tela, Function(C) C = "Pagas_Recebidas" OrElse C = "Abertas" OrElse C = "Vencidas")
        Envia_Propriedade_Alterada("Tabela_Receber_Valores_Tela")
    End Sub

    ''' <summary>Reads the receivables again and fills the total box.</summary>
    Public Function Atualizar_Receber_Quadro_Totais() As Task
        Return Task.Run(Sub()
                            Montar_Tabelas()
                            Tabelas_Situacao_Receber()
                            Atualizar_Quadro_Total_Geral_Receber()
                        End Sub)
    End Function

    ''' <summary>Reads the receivables again and fills the box of the totals per situation.</summary>
    Public Function Atualizar_Receber_Quadro_Totais_Situacoes() As Task
        Return Task.Run(Sub()
                            Montar_Tabelas()
                            Tabelas_Situacao_Receber()
                            Atualizar_Quadro_Totais_Situacoes_Receber()
                        End Sub)
    End Function

    ''' <summary>Reads the receivables again and fills the box of what was received and what is to receive.</summary>
    Public Function Atualizar_Receber_Quadro_Recebidas_Receber() As Task
        Return Task.Run(Sub()
                            Montar_Tabelas()
                            Tabelas_Situacao_Receber()
                            Atualizar_Quadro_Recebidas_Receber()
                        End Sub)
    End Function

#End Region

End Class
