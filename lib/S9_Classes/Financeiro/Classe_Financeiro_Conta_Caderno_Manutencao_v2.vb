Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The maintenance of the customers' tab accounts (screen Tela_Conta_Caderno_Manutencao): the entries of a customer
''' (Filtro; the customer is required), with his code and name and the cash register of the sale each came from, and
''' the settlement of the entries chosen (Lista_Selecionados) by the kind chosen (Tipo_Baixa): a receipt or a tab exit
''' pays what they leave open into the level 3 account chosen, a discount or an addition is the value typed
''' (Valor_Baixar), a withdrawal of what the customer did not receive is the quantity typed (Quantidade_Movida).
''' Validar_Linha checks it, Transfere_Configuracoes_Formas_Recebimento_Pagamento and Preenche_Informacoes_Valor
''' make the settlement (Formas_Recebimento_Pagamento) the payment screen takes.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Manutencao_v2
    Inherits Classe_Financeiro_Conta_Caderno_v2

    Private _Tipo_Baixa As Tipo_Baixa_Conta_Caderno
    Private _Lista_Selecionados As New List(Of View_Financeiro_Contas_Busca_Conta_Caderno)
    Private _Valor_Baixar As Decimal
    Private _Valor_Nao_Recebido As Decimal
    Private _Quantidade_Movida As Decimal
    Private _Quantidade_Restante As Decimal
    Private _Configuracoes As Classe_Financeiro_Contas_Configuracoes_v2
    Private _Configuracoes_Manutencao As Classe_Financeiro_Contas_Configuracoes_v2

    Public ReadOnly Property Tipo_RecPag As Pagar_Receber
    Public ReadOnly Property Tela_Origem As Tela_De_Origem

    ''' <summary>The level 3 account a receipt or a tab exit is posted to.</summary>
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3, View_Financeiro_Contas_Busca_Conta_Caderno)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The settlement of the entries chosen, made by Transfere_Configuracoes_Formas_Recebimento_Pagamento.</summary>
    Public Property Formas_Recebimento_Pagamento As Classe_Formas_Recebimento_Pagamento_v2

    ''' <summary>The kinds of settlement offered (Nome shown, Ordem the kind).</summary>
    Public ReadOnly Property Tipos_Baixa As IList = [Enum].GetValues(GetType(Tipo_Baixa_Conta_Caderno)).Cast(Of Tipo_Baixa_Conta_Caderno)().
        Select(Function(T) New With {.Nome = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(T), .Ordem = T}).ToList()

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New()
        Me.Tipo_RecPag = Tipo_RecPag
        Me.Tela_Origem = Tela_Origem
        AddHandler Pesquisa_Concluida, AddressOf Preencher_Caixas
        AddHandler Detalhe_Plano_Contas3.PropertyChanged, Sub()
                                                              Envia_Propriedade_Alterada("Codigo_Plano_Contas3")
                                                              Envia_Propriedade_Alterada("Nome_Plano_Contas3")
                                                          End Sub
    End Sub

#Region "Configurações"
    ''' <summary>The settings of the tab account maintenance (its screen of settings), read on first use.</summary>
    Public ReadOnly Property Configuracoes As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            If _Configuracoes Is Nothing Then _Configuracoes = Classe_Financeiro_Contas_Manutencao_v2.Ler_Configuracoes(Tipo_RecPag, Tela_De_Origem.Conta_Caderno)
            Return _Configuracoes
        End Get
    End Property

    ''' <summary>The settings of the accounts maintenance (the receipt's balance and information), read on first use.</summary>
    Public ReadOnly Property Configuracoes_Manutencao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            If _Configuracoes_Manutencao Is Nothing Then _Configuracoes_Manutencao = Classe_Financeiro_Contas_Manutencao_v2.Ler_Configuracoes(Tipo_RecPag, Tela_Origem)
            Return _Configuracoes_Manutencao
        End Get
    End Property
#End Region

#Region "Busca"
    ''' <summary>Searches the entries of the filters (Filtro) from the first page; the customer is required.</summary>
    Public Overloads Sub Pesquisar(Atualizar As Boolean, Acrescentar As Boolean)
        If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Filtro.Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente")
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar, False, Acrescentar)
    End Sub

    ''' <summary>Empties the entries found and the choice.</summary>
    Public Sub Limpa_Lista()
        Inicia_Lista_Editavel(GetType(View_Financeiro_Contas_Busca_Conta_Caderno))
        Lista_Selecionados = Nothing
    End Sub

    Public Sub Limpar_Filtro()
        Filtro.Limpar_Propriedades()
    End Sub

    ''' <summary>The name of the register of the sale each entry came from (the customers are filled as every search of the entries fills them).</summary>
    Private Sub Preencher_Caixas(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        If e.Exception IsNot Nothing OrElse Lista Is Nothing OrElse Lista.Count = 0 Then Exit Sub
        Dim Lancamentos = Lista.Cast(Of View_Financeiro_Contas_Busca_Conta_Caderno)().ToList()
        Dim Movimentos = Lancamentos.Select(Function(L) L.Ordem_Movimento).Where(Function(O) O <> 0).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Caixas_Movimentos = (From F In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)()
                                     Join C In Contexto.Set(Of Caixas)() On F.Ordem_Caixa Equals C.Ordem
                                     Where Movimentos.Contains(F.Ordem_Movimento)
                                     Select F.Ordem_Movimento, C.Nome).ToList().
                                    GroupBy(Function(M) M.Ordem_Movimento).ToDictionary(Function(G) G.Key, Function(G) G.First().Nome)
            For Each Lancamento In Lancamentos
                If Caixas_Movimentos.ContainsKey(Lancamento.Ordem_Movimento) Then Lancamento.Descricao_Caixa = Caixas_Movimentos(Lancamento.Ordem_Movimento)
            Next
        End Using
    End Sub
#End Region

#Region "Baixa"
    ''' <summary>How the entries chosen are settled.</summary>
    Public Property Tipo_Baixa As Tipo_Baixa_Conta_Caderno
        Get
            Return _Tipo_Baixa
        End Get
        Set(value As Tipo_Baixa_Conta_Caderno)
            SetProperty(_Tipo_Baixa, value)
        End Set
    End Property

    ''' <summary>The entries chosen in the list; what they leave open is Valor_Nao_Recebido and Quantidade_Restante.</summary>
    Public Property Lista_Selecionados As List(Of View_Financeiro_Contas_Busca_Conta_Caderno)
        Get
            Return _Lista_Selecionados
        End Get
        Set(value As List(Of View_Financeiro_Contas_Busca_Conta_Caderno))
            SetProperty(_Lista_Selecionados, If(value, New List(Of View_Financeiro_Contas_Busca_Conta_Caderno)))
            Valor_Nao_Recebido = _Lista_Selecionados.Sum(Function(L) L.Valor_Total - L.Valor_Pago)
            Quantidade_Restante = _Lista_Selecionados.Sum(Function(L) L.Qtde_Base - L.Qtde_Paga)
        End Set
    End Property

    Public Property Valor_Nao_Recebido As Decimal
        Get
            Return _Valor_Nao_Recebido
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Nao_Recebido, value)
        End Set
    End Property

    Public Property Quantidade_Restante As Decimal
        Get
            Return _Quantidade_Restante
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Restante, value)
        End Set
    End Property

    ''' <summary>The value of a discount or an addition.</summary>
    Public Property Valor_Baixar As Decimal
        Get
            Return _Valor_Baixar
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Baixar, value)
        End Set
    End Property

    ''' <summary>The quantity of a withdrawal of what the customer did not receive.</summary>
    Public Property Quantidade_Movida As Decimal
        Get
            Return _Quantidade_Movida
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Movida, value)
        End Set
    End Property

    Public Property Codigo_Plano_Contas3 As Object
        Get
            Return Detalhe_Plano_Contas3.Valor_Chave
        End Get
        Set(value As Object)
            Detalhe_Plano_Contas3.Valor_Chave = value
        End Set
    End Property

    Public Property Nome_Plano_Contas3 As Object
        Get
            Return Detalhe_Plano_Contas3.Valor_Detalhe
        End Get
        Set(value As Object)
            Detalhe_Plano_Contas3.Valor_Detalhe = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the settlement: an entry is chosen; a discount or an addition has a value (a discount no more than what is
    ''' open), a receipt or a tab exit a level 3 account, a withdrawal a quantity no more than what is open.
    ''' </summary>
    Public Sub Validar_Linha()
        If Lista_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Caderno", "Escolha a conta caderno.")
        Select Case Tipo_Baixa
            Case Tipo_Baixa_Conta_Caderno.Desconto, Tipo_Baixa_Conta_Caderno.Acrescimo
                If Valor_Baixar <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor a Baixar")
                If Tipo_Baixa = Tipo_Baixa_Conta_Caderno.Desconto AndAlso Valor_Baixar > Valor_Nao_Recebido Then
                    Throw New Campo_Incorreto("Valor a Baixar", "O desconto não pode ser maior que o valor não recebido (" & Valor_Nao_Recebido.ToString("N2") & ").")
                End If
            Case Tipo_Baixa_Conta_Caderno.Recebimento, Tipo_Baixa_Conta_Caderno.Saida_Conta_Caderno
                If Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Plano_Contas3) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano de Contas 3")
            Case Tipo_Baixa_Conta_Caderno.Sangria_Valor_Cliente_Nao_Recebeu
                If Quantidade_Movida <= 0 Then Throw New Campo_Obrigatorio_Branco("Qtde. Baixada")
                If Quantidade_Movida > Quantidade_Restante Then
                    Throw New Campo_Incorreto("Qtde. Baixada", "A quantidade não pode ser maior que a quantidade restante (" & Quantidade_Restante.ToString("N2") & ").")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A new settlement of the customer and branch of the first entry chosen, posted to the level 3 account chosen; what a
    ''' smaller receipt leaves stays open on the entries, so it makes no new account (partial receipts off) and asks nothing.
    ''' </summary>
    Public Sub Transfere_Configuracoes_Formas_Recebimento_Pagamento()
        Dim Primeira = Lista_Selecionados.First()
        Formas_Recebimento_Pagamento = New Classe_Formas_Recebimento_Pagamento_v2(Tipo_RecPag, Tela_Origem, Primeira.Ordem_Cli_For, Primeira.Ordem_Filial)
        Formas_Recebimento_Pagamento.Detalhe_Plano_Contas3.Valor_Salvar = Detalhe_Plano_Contas3.Valor_Salvar
        Formas_Recebimento_Pagamento.Configuracoes.Permite_Recebimento_Parcial = False
        Formas_Recebimento_Pagamento.Resto_Fica_Nas_Contas = True
    End Sub

    ''' <summary>
    ''' The entries the settlement pays: by a receipt or a tab exit what each leaves open; by a discount or an addition
    ''' nothing (the value typed changes the entries, Baixar_Lancamentos, and nothing is received); by a withdrawal the
    ''' value of the quantity typed, in the proportion of the entry's value to its quantity.
    ''' </summary>
    Public Sub Preenche_Informacoes_Valor()
        For Each Lancamento In Lista_Selecionados
            Dim Valor As Decimal
            Select Case Tipo_Baixa
                Case Tipo_Baixa_Conta_Caderno.Desconto, Tipo_Baixa_Conta_Caderno.Acrescimo
                    Valor = 0
                Case Tipo_Baixa_Conta_Caderno.Sangria_Valor_Cliente_Nao_Recebeu
                    Valor = If(Lancamento.Qtde_Base = 0, 0D, Math.Round(Lancamento.Valor_Base * Quantidade_Movida / Lancamento.Qtde_Base, 2))
                Case Else
                    Valor = Lancamento.Valor_Total - Lancamento.Valor_Pago
            End Select
            Formas_Recebimento_Pagamento.Lista_Informacoes_Contas.Add(New Informacoes_Contas_Recebimento_Pagamento With {
                .Ordem_Conta = Lancamento.Ordem, .Ordem_Cli_For = Lancamento.Ordem_Cli_For, .Valor_Conta = Valor, .Data_Vencimento = Lancamento.Data_Emissao})
        Next
    End Sub

    ''' <summary>
    ''' Writes the settlement confirmed on the payment screen (Formas_Recebimento_Pagamento), in one save: the entries
    ''' chosen by its kind (Baixar_Lancamentos), the payment with its cheques, card slips and instalments (and the
    ''' accounts they make) and what it takes and gives besides its forms, as the maintenance writes it
    ''' (Gravar_Lancamentos: credit used, change kept as credit, the bank-account amount as a bank entry).
    ''' True when some entry was settled.
    ''' </summary>
    Public Function Gravar_Baixa() As Task(Of Boolean)
        Dim Formas = Formas_Recebimento_Pagamento
        Formas.Ratear_Valores()
        Dim Ordens = Lista_Selecionados.Select(Function(L) L.Ordem).ToList()
        Dim Recebidos = Formas.Lista_Informacoes_Contas.GroupBy(Function(I) I.Ordem_Conta).ToDictionary(Function(G) G.Key, Function(G) G.Sum(Function(I) I.Valor_Recebido))
        Dim Ajustes = Formas.Lista_Informacoes_Contas.GroupBy(Function(I) I.Ordem_Conta).ToDictionary(Function(G) G.Key, Function(G) G.Sum(Function(I) I.Valor_Devido - I.Valor_Conta))
        Dim Tipo = Tipo_Baixa, Valor = Valor_Baixar, Quantidade = Quantidade_Movida
        Dim Plano = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Plano_Contas3)
        Dim Data = If(Formas.Data_Recebimento_Pagamento, Date.Today)
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID), Transacao = Contexto.Database.BeginTransaction()
                    Dim Lancamentos = Contexto.Set(Of View_Financeiro_Contas_Busca_Conta_Caderno)().Where(Function(L) Ordens.Contains(L.Ordem)).ToList()
                    If Lancamentos.Count = 0 Then Return False
                    Baixar_Lancamentos(Lancamentos, Tipo, Valor, Quantidade, Recebidos, Data, Ajustes)
                    Dim Primeiro = Lancamentos.First()
                    Dim Registro = Formas.Linha
                    If Registro.Ordem_Cli_For = 0 Then Registro.Ordem_Cli_For = Primeiro.Ordem_Cli_For
                    Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Registro)
                    Contexto.SaveChanges()
                    Formas.Gravar_Lancamentos(Contexto, Registro.Ordem_Cli_For, Primeiro.Ordem_Filial, Data, Primeiro.Descricao)
                    Formas.Adicionar_Formas_Contas(Contexto, Primeiro.Descricao, Primeiro.Ordem_Filial, Plano, Primeiro.Ordem_Vendedor1, Primeiro.Ordem_Vendedor2, Data, Tela_Origem)
                    Contexto.SaveChanges()
                    Transacao.Commit()
                End Using
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' The entries settled by the kind Tipo: a receipt or a tab exit pays each by what the payment gave it (Recebidos,
    ''' by the entry's Ordem), the quantity paid following in proportion; a discount lowers and an addition raises each
    ''' entry's value by its share of Valor (Partes_Valor), as the discount or adjustment typed on the payment screen (Ajustes) does on a
    ''' receipt; a withdrawal of what the customer did not receive takes Quantidade out of each entry,
    ''' with its value at the entry's unit value. An entry left with nothing open is closed on Data.
    ''' </summary>
    Public Shared Sub Baixar_Lancamentos(Lancamentos As IList(Of View_Financeiro_Contas_Busca_Conta_Caderno), Tipo As Tipo_Baixa_Conta_Caderno, Valor As Decimal,
                                         Quantidade As Decimal, Recebidos As IDictionary(Of Integer, Decimal), Data As Date,
                                         Optional Ajustes As IDictionary(Of Integer, Decimal) = Nothing)
        Dim Partes = Partes_Valor(Lancamentos, Valor)
        For Each Lancamento In Lancamentos
            Select Case Tipo
                Case Tipo_Baixa_Conta_Caderno.Desconto
                    Lancamento.Valor_Base -= Partes(Lancamentos.IndexOf(Lancamento))
                Case Tipo_Baixa_Conta_Caderno.Acrescimo
                    Lancamento.Valor_Base += Partes(Lancamentos.IndexOf(Lancamento))
                Case Tipo_Baixa_Conta_Caderno.Sangria_Valor_Cliente_Nao_Recebeu
                    If Lancamento.Qtde_Base <> 0 Then Lancamento.Valor_Base -= Math.Round(Lancamento.Valor_Base * Quantidade / Lancamento.Qtde_Base, 2)
                    Lancamento.Qtde_Base -= Quantidade
                Case Else
                    Dim Recebido, Ajuste As Decimal
                    If Recebidos.TryGetValue(Lancamento.Ordem, Recebido) Then Lancamento.Valor_Pago += Recebido
                    If Ajustes IsNot Nothing AndAlso Ajustes.TryGetValue(Lancamento.Ordem, Ajuste) Then Lancamento.Valor_Base += Ajuste
                    Lancamento.Qtde_Paga = If(Lancamento.Valor_Base = 0, Lancamento.Qtde_Base, Math.Min(Lancamento.Qtde_Base, Math.Round(Lancamento.Qtde_Base * Lancamento.Valor_Pago / Lancamento.Valor_Base, 2)))
            End Select
            If Lancamento.Valor_Pago >= Lancamento.Valor_Base Then
                Lancamento.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
                Lancamento.Data_Pagamento = Data
            End If
        Next
    End Sub

    ''' <summary>A discount or an addition of Valor shared among the entries by what each leaves open, in cents.</summary>
    Public Shared Function Partes_Valor(Lancamentos As IList(Of View_Financeiro_Contas_Busca_Conta_Caderno), Valor As Decimal) As List(Of Decimal)
        Return Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2.Ratear(Valor, Lancamentos.Select(Function(L) L.Valor_Total - L.Valor_Pago).ToList())
    End Function

    ''' <summary>
    ''' The entries settled as the accounts a receipt lists: each with its customer, description and date, of the value
    ''' the settlement received for it.
    ''' </summary>
    Public Function Contas_Recibo() As ObservableCollection(Of IFinanceiro_Contas)
        Dim Contas = Lista_Selecionados.Select(Function(L) CType(New Financeiro_Contas With {
            .Ordem = L.Ordem, .Ordem_Cli_For = L.Ordem_Cli_For, .Descricao = L.Descricao, .Data_Vencimento = L.Data_Emissao,
            .Valor_Total = Formas_Recebimento_Pagamento.Lista_Informacoes_Contas.Where(Function(I) I.Ordem_Conta = L.Ordem).Sum(Function(I) I.Valor_Recebido)}, IFinanceiro_Contas))
        Return New ObservableCollection(Of IFinanceiro_Contas)(Contas)
    End Function

    ''' <summary>The receipt of the entries settled.</summary>
    Public Function Gerar_Recibo(Contas As ObservableCollection(Of IFinanceiro_Contas), Incluir_Saldo_Futuro As Boolean,
                                 Optional Editavel As Boolean = False, Optional Obriga_Imprimir As Boolean = False) As Classe_Financeiro_Recibos
        Dim Recibo As New Classe_Financeiro_Recibos(Tela_Origem, Tipo_RecPag = Pagar_Receber.Pagar, False, False, Editavel, False, Obriga_Imprimir)
        Recibo.Gerar(Contas, Incluir_Saldo_Futuro)
        Return Recibo
    End Function
#End Region

End Class
