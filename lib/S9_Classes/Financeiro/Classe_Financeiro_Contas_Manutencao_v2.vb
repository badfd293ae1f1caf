Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The accounts of the payables/receivables maintenance: the accounts controller that settles the accounts chosen
''' (Receber) and makes the receipt of the accounts settled.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_v2
    Inherits Classe_Financeiro_Contas_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    Private _Configuracoes_Manutencao As Classe_Financeiro_Contas_Configuracoes_v2

    ''' <summary>The stored settings of the maintenance screen (its default accounts, fees and limits), read on first use.</summary>
    Public ReadOnly Property Configuracoes_Manutencao As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            If _Configuracoes_Manutencao Is Nothing Then _Configuracoes_Manutencao = Ler_Configuracoes(Tipo_RecPag, Tela_Origem)
            Return _Configuracoes_Manutencao
        End Get
    End Property

    ''' <summary>The settings of a screen (stored ones read when there is a database).</summary>
    Protected Friend Shared Function Ler_Configuracoes(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem) As Classe_Financeiro_Contas_Configuracoes_v2
        Dim Configuracoes As New Classe_Financeiro_Contas_Configuracoes_v2(Tipo_RecPag, Tela_Origem)
        If Not String.IsNullOrWhiteSpace(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9) Then Configuracoes.Carregar_Configuracoes_Anteriores()
        Return Configuracoes
    End Function

    ''' <summary>The simulation of discounting the titles chosen at a bank.</summary>
    Public ReadOnly Property Simulador As New Classe_Financeiro_Simulador_Desconto
    ''' <summary>The date the accounts are settled (or discounted) on.</summary>
    Private _Data_Quitacao As Date? = Date.Today
    Public Property Data_Quitacao As Date?
        Get
            Return _Data_Quitacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Quitacao, value)
        End Set
    End Property
    ''' <summary>The bank's charges of a discount or custody, in money and in percent of the titles.</summary>
    Private _Valor_Taxa_Reais As Decimal
    Public Property Valor_Taxa_Reais As Decimal
        Get
            Return _Valor_Taxa_Reais
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Taxa_Reais, value)
        End Set
    End Property
    Public Property Valor_Taxa_Porcentagem As Decimal
    ''' <summary>The description of the entries the operation posts.</summary>
    Public Property Descricao_Historico As String

    ''' <summary>Reads the account Ordem (in a fresh context with Novo_Contexto).</summary>
    Public Overloads Function Acha1(Ordem As Integer, Novo_Contexto As Boolean) As Boolean
        Return MyBase.Acha1(Ordem, Nothing, Novo_Contexto)
    End Function

    ''' <summary>
    ''' The receipt of the accounts settled (paid by a supplier's receipt when the accounts are payables), with the
    ''' balance still open of the customer when Incluir_Saldo_Futuro. An account the settlement (Formas_Recebimento_Pagamento)
    ''' paid shows what it received (Valor_Total_Cobrado), not its value.
    ''' </summary>
    Public Function Gerar_Recibo(Contas As ObservableCollection(Of IFinanceiro_Contas), Incluir_Saldo_Futuro As Boolean,
                                 Optional Editavel As Boolean = False, Optional Obriga_Imprimir As Boolean = False) As Classe_Financeiro_Recibos
        Dim Recibo As New Classe_Financeiro_Recibos(Tela_Origem, Tipo_RecPag = Pagar_Receber.Pagar, False, False, Editavel, False, Obriga_Imprimir)
        If Incluir_Saldo_Futuro AndAlso Contas.Count > 0 Then
            Dim Cli_For = Contas(0).Ordem_Cli_For
            Dim Codigo_RecPag = Codigo_Pagar_Receber
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Recibo.Lista_Contas_Em_Aberto = Contexto_Lista.Set(Of Financeiro_Contas)().
                Where(Function(C) C.Ordem_Cli_For = Cli_For AndAlso C.Pagar_Receber = Codigo_RecPag AndAlso C.Situacao = Aberto).ToList()
        End If
        For Each Conta In Contas
            Dim Recebido = Formas_Recebimento_Pagamento.Lista_Informacoes_Contas.Where(Function(I) I.Ordem_Conta = Conta.Ordem).Sum(Function(I) I.Valor_Recebido)
            If Recebido > 0 Then Conta.Valor_Total_Cobrado = Recebido
        Next
        Recibo.Gerar(Contas, Incluir_Saldo_Futuro)
        Return Recibo
    End Function

    ''' <summary>
    ''' Settles the accounts chosen (clientes_Select, IFinanceiro_Contas) with Formas_Recebimento_Pagamento: checks
    ''' it (Confirmar_Recebimento), shares it among them (Ratear_Valores) and writes, in one save, each account's
    ''' interest, fine, discount and what was paid of it (settled when paid in full; when paid in part, settled for
    ''' that part with a new open account of the rest, related to it), the settlement (for what was paid) with its cheques, card slips
    ''' and installments, the new open accounts those make (described by the settlement's Descricao_Contas and
    ''' credited to its sellers when it has them; its installments renegotiate the accounts settled, Agrupar_Renegociacao) and
    ''' what it takes and gives besides (Gravar_Lancamentos: credit used,
    ''' change kept as credit, tab and bank amounts). The accounts settled keep the settlement's Ordem
    ''' (Ordem_Formas_Recebimento_Pagamento), the accounts and entries it made keep it as their origin. Abrir_Modal_Senha is the screen's concern (the
    ''' password is asked before calling). True when something was settled.
    ''' </summary>
    Public Overridable Function Receber(clientes_Select As IEnumerable, Optional Abrir_Modal_Senha As Boolean = False) As Task(Of Boolean)
        Dim Formas = Formas_Recebimento_Pagamento
        If Formas.Lista_Informacoes_Contas.Count = 0 Then Formas.Insere_Conta_Forma_Pagamento(clientes_Select)
        Formas.Confirmar_Recebimento(True)
        Formas.Ratear_Valores()
        Return Task.Run(Function() Gravar_Recebimento(Formas))
    End Function

    Private Function Gravar_Recebimento(Formas As Classe_Formas_Recebimento_Pagamento_v2) As Boolean
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Data = If(Formas.Data_Recebimento_Pagamento, Date.Today)
        Dim Recebeu = False

        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Using Transacao = Contexto.Database.BeginTransaction()
                Dim Contas = Contexto.Set(Of Financeiro_Contas)()
                Dim Primeira As Financeiro_Contas = Nothing
                Dim Liquidadas As New List(Of Financeiro_Contas)
                Dim Restantes As New List(Of Financeiro_Contas)
                For Each Info In Formas.Lista_Informacoes_Contas.Where(Function(I) I.Ordem_Conta <> 0 AndAlso I.Valor_Recebido > 0)
                    Dim Ordem_Conta = Info.Ordem_Conta
                    Dim Conta = Contas.Where(Function(C) C.Ordem = Ordem_Conta).FirstOrDefault()
                    If Conta Is Nothing Then Continue For
                    If Primeira Is Nothing Then Primeira = Conta
                    Conta.Valor_Juros = Info.Valor_Juros
                    Conta.Valor_Multa = Info.Valor_Multa
                    Conta.Valor_Desconto = Info.Valor_Desconto
                    Conta.Valor_Total_Cobrado = Info.Valor_Recebido
                    Conta.Valor_Pago += Info.Valor_Recebido
                    Conta.Data_Pagamento = Data
                    Conta.Ordem_Caixa = Formas.Linha.Ordem_Caixa
                    Conta.Situacao = Efetivada
                    Liquidadas.Add(Conta)
                    If Info.Valor_Restante > 0 Then
                        Restantes.Add(New Financeiro_Contas With {
                            .Pagar_Receber = Conta.Pagar_Receber, .Tipo = Conta.Tipo, .Tipo_Conta = Conta.Tipo_Conta,
                            .Descricao = If(String.IsNullOrWhiteSpace(Formas.Descricao_Parcial), Conta.Descricao, Formas.Descricao_Parcial),
                            .Ordem_Cli_For = Conta.Ordem_Cli_For, .Ordem_Filial = Conta.Ordem_Filial, .Ordem_Plano_Contas3 = Conta.Ordem_Plano_Contas3,
                            .Ordem_Centro_Custo = Conta.Ordem_Centro_Custo, .Ordem_Pai = Conta.Ordem_Pai, .Ordem_Financeiro_Relacao = Conta.Ordem,
                            .Data_Emissao = Data, .Data_Vencimento = If(Formas.Vencimento_Parcial, If(Conta.Data_Vencimento, Data)), .Valor_Base = Info.Valor_Restante,
                            .Valor_Total = Info.Valor_Restante, .Situacao = Aberto, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_Origem)})
                        Contas.Add(Restantes.Last())
                    End If
                    Recebeu = True
                Next
                If Not Recebeu Then Return False

                Dim Registro = Formas.Linha
                ' What stays open, in the new accounts or in accounts the part paid did not reach, came in or went out in no form.
                Registro.Valor_Total -= Formas.Valor_Faltante
                Dim Cliente = If(Registro.Ordem_Cli_For <> 0, Registro.Ordem_Cli_For, Primeira.Ordem_Cli_For)
                Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Registro)
                Contexto.SaveChanges()
                Formas.Gravar_Lancamentos(Contexto, Cliente, Primeira.Ordem_Filial, Data, If(Formas.Descricao_Contas, Primeira.Descricao))
                For Each Conta In Liquidadas
                    Conta.Ordem_Formas_Recebimento_Pagamento = Registro.Ordem
                Next
                For Each Conta In Restantes
                    Conta.Ordem_Formas_Recebimento_Pagamento_Origem = Registro.Ordem
                Next
                Repassar_Cheques_E_Lancamentos(Formas, Contas, Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)(), Registro.Ordem, Primeira.Ordem_Cli_For, Data)

                Dim Novas = Formas.Adicionar_Formas_Contas(Contexto, Primeira.Descricao, Primeira.Ordem_Filial, Primeira.Ordem_Plano_Contas3,
                                                           Primeira.Ordem_Vendedor1, Primeira.Ordem_Vendedor2, Data, Tela_Origem)
                For Each Conta In Novas
                    Conta.Ordem_Financeiro_Relacao = Primeira.Ordem
                Next
                Dim Conta_Paga = Formas.Controlador_Conta_Paga_Cartao.Gerar_Conta(Primeira.Ordem_Filial, Registro.Ordem_Caixa, Data, Tela_Origem)
                If Conta_Paga IsNot Nothing Then
                    Conta_Paga.Ordem_Formas_Recebimento_Pagamento_Origem = Registro.Ordem
                    Contas.Add(Conta_Paga)
                End If
                Contexto.SaveChanges()
                Agrupar_Renegociacao(Liquidadas, Novas)
                Contexto.SaveChanges()
                Transacao.Commit()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' A settlement paid in new installments renegotiates the accounts it settled (Liquidadas): once its new accounts
    ''' (Novas) are written, its installments among them (neither cheques nor card slips) and the accounts settled make one
    ''' group, of the first installment's Ordem (Ordem_Renegociado_Agrupado), as the searches' "Somente Renegociados", the
    ''' link screens and the protest withdrawal read it. Nothing when it made no installment.
    ''' </summary>
    Public Shared Sub Agrupar_Renegociacao(Liquidadas As IEnumerable(Of Financeiro_Contas), Novas As IEnumerable(Of Financeiro_Contas))
        Dim Cheques_Cartoes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque().Concat(Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()).ToList()
        Dim Parcelas = Novas.Where(Function(C) Not Cheques_Cartoes.Contains(C.Tipo)).ToList()
        If Parcelas.Count = 0 Then Exit Sub
        For Each Conta In Liquidadas.Concat(Parcelas)
            Conta.Ordem_Renegociado_Agrupado = Parcelas(0).Ordem
        Next
    End Sub

    ''' <summary>
    ''' What a settlement takes in besides its forms: the customers' cheques passed on (Lista_Cheques_Cliente) leave as
    ''' paid by the settlement Ordem_Registro on Data, and the unidentified bank entries it took
    ''' (Lista_Lancamentos_Nao_Identificados) become the customer's Ordem_Cli_For, taken in by the settlement, so neither is
    ''' offered again (undoing the settlement reopens the cheques and leaves the entries unidentified again).
    ''' </summary>
    Public Shared Sub Repassar_Cheques_E_Lancamentos(Formas As Classe_Formas_Recebimento_Pagamento_v2, Contas As IQueryable(Of Financeiro_Contas),
                                                     Lancamentos As IQueryable(Of Financeiro_Contas_Bancarias_Lancamentos), Ordem_Registro As Integer,
                                                     Ordem_Cli_For As Integer, Data As Date)
        Dim Cheques = Formas.Lista_Cheques_Cliente.Select(Function(C) C.Ordem).ToList()
        For Each Cheque In Contas.Where(Function(C) Cheques.Contains(C.Ordem)).ToList()
            Cheque.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
            Cheque.Valor_Total_Cobrado = Cheque.Valor_Total
            Cheque.Valor_Pago = Cheque.Valor_Total
            Cheque.Data_Pagamento = Data
            Cheque.Ordem_Formas_Recebimento_Pagamento = Ordem_Registro
        Next
        Dim Entradas = Formas.Lista_Lancamentos_Nao_Identificados.Select(Function(L) L.Ordem).ToList()
        For Each Lancamento In Lancamentos.Where(Function(L) Entradas.Contains(L.Ordem)).ToList()
            Lancamento.Ordem_Cli_For = Ordem_Cli_For
            Lancamento.Ordem_Formas_Recebimento_Pagamento = Ordem_Registro
        Next
    End Sub

    ''' <summary>
    ''' The credit the settlement used (Linha.Credito_Valor) taken off the open credit of Ordem_Cli_For as a credit given back
    ''' takes it (Classe_Financeiro_Credito_Lancamento.Retirar_Credito_Partes on the open credit accounts, which raises
    ''' Campo_Incorreto when the credit open is less): the customer's credit with the company, or in a payment the
    ''' company's credit with the supplier (Formas.Tipo_Credito). One credit entry of the part taken from each account,
    ''' none when no credit was used.
    ''' </summary>
    Public Shared Function Retirar_Credito_Usado(Formas As Classe_Formas_Recebimento_Pagamento_v2, Contas As IQueryable(Of Financeiro_Contas),
                                                 Entradas As IQueryable(Of View_Financeiro_Credito), Ordem_Cli_For As Integer, Ordem_Filial As Integer,
                                                 Data As Date, Descricao As String) As List(Of View_Financeiro_Credito)
        Dim Valor = Formas.Linha.Credito_Valor
        If Valor <= 0 Then Return New List(Of View_Financeiro_Credito)
        Dim Abertas = Classe_Financeiro_Credito_Lancamento.Contas_Credito_Abertas(Contas, Entradas, Ordem_Cli_For, Formas.Tipo_Credito)
        Return Classe_Financeiro_Credito_Lancamento.Retirar_Credito_Partes(Abertas, Valor, Data).Select(Function(P) New View_Financeiro_Credito With {
            .Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Ordem_Cli_For, .Ordem_Financeiro_Contas = P.Conta.Ordem, .Data = Data, .Valor = P.Parte,
            .Descricao = Descricao, .Acao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString()}).ToList()
    End Function

    ''' <summary>
    ''' The change the customer/supplier keeps as credit (Transforma_Troco_Em_Credito) instead of taking it: it is no
    ''' longer change paid out (Linha.Troco, which the register counts as money gone) and becomes credit under the
    ''' change's account of the settings (Detalhe_Plano_Contas3_Troco): in a receipt the customer's credit, the open
    ''' payable to Ordem_Cli_For a credit left by the customer makes (Classe_Financeiro_Credito_Lancamento); in a payment
    ''' the mirror, the company's credit with the supplier, an open receivable from him. Nothing when no change is kept.
    ''' </summary>
    Public Shared Function Troco_Em_Credito(Formas As Classe_Formas_Recebimento_Pagamento_v2, Ordem_Cli_For As Integer, Ordem_Filial As Integer,
                                            Data As Date, Descricao As String) As Financeiro_Contas
        Dim Troco = Formas.Linha.Troco
        If Not Formas.Transforma_Troco_Em_Credito OrElse Troco <= 0 Then Return Nothing
        Formas.Linha.Troco = 0
        Return Conta_Credito(Formas, Troco, CInt(Val(If(Formas.Configuracoes.Detalhe_Plano_Contas3_Troco.Valor_Salvar, 0))), Ordem_Cli_For, Ordem_Filial, Data, Descricao)
    End Function

    ''' <summary>
    ''' The customer's credit a simple exchange gives when the goods he gives back are worth more than what he pays
    ''' (Credito_Troca): an open credit account of that value, as the change kept as credit, under the exchange's account
    ''' (Ordem_Plano_Contas3_Troca). Nothing when the goods do not pass the total.
    ''' </summary>
    Public Shared Function Credito_Da_Troca(Formas As Classe_Formas_Recebimento_Pagamento_v2, Ordem_Cli_For As Integer, Ordem_Filial As Integer,
                                            Data As Date, Descricao As String) As Financeiro_Contas
        If Formas.Credito_Troca <= 0 Then Return Nothing
        Return Conta_Credito(Formas, Formas.Credito_Troca, Formas.Ordem_Plano_Contas3_Troca, Ordem_Cli_For, Ordem_Filial, Data, Descricao)
    End Function

    ''' <summary>
    ''' An open credit account of Valor (Classe_Financeiro_Credito_Lancamento.Conta_Credito): payable to the customer of a
    ''' receipt, receivable from the supplier of a payment.
    ''' </summary>
    Private Shared Function Conta_Credito(Formas As Classe_Formas_Recebimento_Pagamento_v2, Valor As Decimal, Ordem_Plano_Contas3 As Integer, Ordem_Cli_For As Integer,
                                          Ordem_Filial As Integer, Data As Date, Descricao As String) As Financeiro_Contas
        Return Classe_Financeiro_Credito_Lancamento.Conta_Credito(If(Formas.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar, Pagar_Receber.Receber, Pagar_Receber.Pagar),
                                                                  Valor, Ordem_Plano_Contas3, Ordem_Cli_For, Ordem_Filial, Data, Descricao)
    End Function

    ''' <summary>
    ''' The settlement's tab-account amount (Conta_Caderno_Valor) put on the tab account of Ordem_Cli_For to be settled
    ''' later, an open entry of the value checked and filled as the tab entries are (Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha):
    ''' in a receipt a purchase (Saida) the customer owes, in a payment the mirror, a return (Entrada) the company owes the
    ''' supplier; a sale's (Movimento) carries the sale and its sellers (the settlement's when it names them). Nothing when
    ''' the tab account was not used.
    ''' </summary>
    Public Shared Function Lancamento_Conta_Caderno(Formas As Classe_Formas_Recebimento_Pagamento_v2, Ordem_Cli_For As Integer, Ordem_Filial As Integer,
                                                    Data As Date, Descricao As String, Optional Movimento As Movimento = Nothing) As View_Financeiro_Contas_Busca_Conta_Caderno
        If Formas.Linha.Conta_Caderno_Valor <= 0 Then Return Nothing
        Dim Lancamento As New View_Financeiro_Contas_Busca_Conta_Caderno With {
            .Data_Emissao = Data, .Descricao = Descricao, .Valor_Base = Formas.Linha.Conta_Caderno_Valor, .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)}
        Classe_Financeiro_Conta_Caderno_v2.Preencher_Linha(Lancamento, Ordem_Filial, Ordem_Cli_For, If(Formas.Ordem_Vendedor1 <> 0, Formas.Ordem_Vendedor1, If(Movimento?.Ordem_Vendedor1, 0)),
                                                           If(Formas.Ordem_Vendedor2 <> 0, Formas.Ordem_Vendedor2, If(Movimento?.Ordem_Vendedor2, 0)), If(Movimento?.Ordem, 0), Movimento?.Sequencia.ToString(), 0, 0, 0, Nothing,
                                                           If(Formas.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar, S9_Ambiente.Enumerador.Tipo_Operacao.Entrada, S9_Ambiente.Enumerador.Tipo_Operacao.Saida))
        Return Lancamento
    End Function

    ''' <summary>
    ''' The settlement's bank-account amount (Conta_Bancaria_Valor) as an entry in the bank account chosen
    ''' (Detalhe_Conta_Bancaria, required as for every bank entry): money in (credit) for a receipt, out (debit) for a
    ''' payment. Nothing when the bank account was not used.
    ''' </summary>
    Public Shared Function Lancamento_Bancario(Formas As Classe_Formas_Recebimento_Pagamento_v2, Ordem_Cli_For As Integer, Ordem_Filial As Integer,
                                               Data As Date, Descricao As String, Tela_Origem As Tela_De_Origem) As Financeiro_Contas_Bancarias_Lancamentos
        If Formas.Linha.Conta_Bancaria_Valor <= 0 Then Return Nothing
        Dim Conta = CInt(Val(If(Formas.Detalhe_Conta_Bancaria.Valor_Salvar, 0)))
        If Conta = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
        Return New Financeiro_Contas_Bancarias_Lancamentos With {
            .Ordem_Conta_Bancaria = Conta, .Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Ordem_Cli_For, .Data_Emissao = Data, .Data_Gravacao = Date.Now,
            .Descricao = Descricao, .Valor = Formas.Linha.Conta_Bancaria_Valor, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_Origem),
            .Credito_Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Formas.Tipo_Recebimento_Pagamento = Pagar_Receber.Pagar, Credito_Debito.Debito, Credito_Debito.Credito))}
    End Function

    ''' <summary>
    ''' Throws when the boleto and booklet slips already made in the branch (receivable accounts of kind Boleto or Carnê
    ''' that have our number) reach the number allowed (Quantidade_Impressoes_Boleto_Carne_Permitidas of the settings of
    ''' the receivables maintenance; 0: no limit). Its message is shown to the user as is.
    ''' </summary>
    Public Shared Sub Verificar_Quantidade_Impressoes_Boleto_Carne_Permitidas()
        Dim Permitidas = Ler_Configuracoes(Pagar_Receber.Receber, Tela_De_Origem.Manutencao_Contas).Quantidade_Impressoes_Boleto_Carne_Permitidas
        If Permitidas <= 0 Then Exit Sub
        Dim Emitidos = Contar_Boletos_Carnes_Emitidos()
        If Emitidos >= Permitidas Then
            Throw New InvalidOperationException("A quantidade de impressões de boletos e carnês permitida (" & Permitidas & ") já foi atingida.")
        End If
    End Sub

    ''' <summary>The receivable accounts of kind Boleto or Carnê of the current branch that have our number (their slip was made).</summary>
    Public Shared Function Contar_Boletos_Carnes_Emitidos() As Integer
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Boletos_Carnes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
        Boletos_Carnes.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto))
        Dim Filial As Integer = If(S9_Ambiente.Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem))
        Using Contexto = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Financeiro_Contas)().Count(
                Function(C) C.Pagar_Receber = Receber AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso
                            (Boletos_Carnes.Contains(C.Tipo) OrElse Boletos_Carnes.Contains(C.Tipo_Conta)) AndAlso
                            C.Nosso_Numero IsNot Nothing AndAlso C.Nosso_Numero <> "")
        End Using
    End Function

End Class
