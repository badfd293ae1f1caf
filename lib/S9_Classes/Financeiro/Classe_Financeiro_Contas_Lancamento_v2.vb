Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The entry of payable or receivable accounts: a new account takes the screen's defaults, is checked
''' before it is written (customer/supplier, plan of accounts, value, dates), may be cancelled with a reason and
''' reactivated, and a forecast account may be repeated for the next month. A card receivable falls due the
''' administrator's days after its issue.
''' </summary>
Public Class Classe_Financeiro_Contas_Lancamento_v2
    Inherits Classe_Financeiro_Contas_v2

    ''' <summary>Where an account passed on came from: a movement or another account.</summary>
    Public Enum Enum_Tela_Origem_Repasse
        Movimento
        Financeiro
    End Enum

    Public ReadOnly Property Configuracoes As Classe_Financeiro_Contas_Configuracoes_v2
    Public ReadOnly Property Detalhe_Cartao As New Detalhes_Sub_Tabela(Of Administradoras_Cartao, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Banco As New Detalhes_Sub_Tabela(Of Bancos, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The kinds an account is typed as (its Tipo and Tipo_Conta), as the collection groups list them, less those the accounts search has no box for.</summary>
    Public ReadOnly Property Tipos As JaltaRio_Funcoes.Lista_Combo = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Tipos_Conta)(Nothing,
        Function(E) {Tipos_Conta.Carteira, Tipos_Conta.Boleto, Tipos_Conta.Carne, Tipos_Conta.Cheque}.Contains(CType(E.Valor, Tipos_Conta)))

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
        Configuracoes = New Classe_Financeiro_Contas_Configuracoes_v2(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The collection of the account being edited (Carregar_Informacoes_Cobranca reads its steps).</summary>
    Public ReadOnly Property Cobranca As New Classe_Cobranca_Manutencao

    ''' <summary>Reads the collection steps taken on the account being edited into Cobranca.Lista_Passos_Conta.</summary>
    Public Function Carregar_Informacoes_Cobranca() As Task
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then
            Cobranca.Lista_Passos_Conta = New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
            Return Task.CompletedTask
        End If
        Return Cobranca.Ler_Itens_Passos_Cobranca_Conta(Linha.Ordem, Linha.Ordem_Filial, Linha.Tipo)
    End Function

    Private _Permissoes As Permissoes_Lancamento_Contas

    ''' <summary>What the employee logged in may do on the entry (read on first use).</summary>
    Public ReadOnly Property Permissoes As Permissoes_Lancamento_Contas
        Get
            If _Permissoes Is Nothing Then
                _Permissoes = New Permissoes_Lancamento_Contas(If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Permissoes
        End Get
    End Property

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    ''' <summary>A new open account of the kind of the screen, issued today in the current branch.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Preencher_Nova(Linha)
        Linha = Linha
    End Sub

    Private WithEvents _Conta_Digitada As Financeiro_Contas

    Private Sub Linha_Trocada(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles MyBase.PropertyChanged
        If e.PropertyName = "Linha" Then _Conta_Digitada = Linha
    End Sub

    ''' <summary>The total of the account typed (Valor_Total, the entry's Total) follows its value, discount, interest, fine and protest fee.</summary>
    Private Sub Valor_Digitado(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Conta_Digitada.PropertyChanged
        If Not {"Valor_Base", "Valor_Desconto", "Valor_Juros", "Valor_Multa", "Valor_Protesto"}.Contains(e.PropertyName) Then Exit Sub
        With _Conta_Digitada
            .Valor_Total = .Valor_Base - .Valor_Desconto + .Valor_Juros + .Valor_Multa + .Valor_Protesto
        End With
    End Sub

    Private Sub Preencher_Nova(Conta As Financeiro_Contas)
        Conta.Pagar_Receber = Codigo_Pagar_Receber
        Conta.Situacao = Codigo(Situacao_Conta.Em_Aberto)
        Conta.Tela_Origem = Codigo(Tela_Origem)
        Conta.Data_Emissao = Date.Today
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Conta.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

    ''' <summary>Reads the screen's stored settings (when there is a database) and puts its default account
    ''' (Detalhe_Plano_Contas3_RecDesp of the settings) on the account being typed.</summary>
    Public Sub Carregar_Dados_Padrao()
        If Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then Configuracoes.Carregar_Configuracoes_Anteriores()
        If Configuracoes.Detalhe_Plano_Contas3_RecDesp.Valor_Salvar IsNot Nothing AndAlso Val(Configuracoes.Detalhe_Plano_Contas3_RecDesp.Valor_Salvar) <> 0 Then
            Detalhe_Plano_Contas3.Valor_Salvar = Configuracoes.Detalhe_Plano_Contas3_RecDesp.Valor_Salvar
        End If
    End Sub

    ''' <summary>
    ''' A card receivable falls due the days the card administrator (Detalhe_Cartao) takes to pay after the issue
    ''' date; any other account keeps the due date typed.
    ''' </summary>
    Public Sub Calcula_Vencimento()
        If Linha Is Nothing OrElse Not Linha.Data_Emissao.HasValue Then Exit Sub
        Dim Administradora = TryCast(Detalhe_Cartao.Linha_Detalhe, Administradoras_Cartao)
        If Administradora Is Nothing Then Exit Sub
        Linha.Data_Vencimento = Linha.Data_Emissao.Value.Date.AddDays(Administradora.Dias_Recebimento)
    End Sub

    ''' <summary>
    ''' Raises the validation exception of the first field that does not allow the account to be written: no
    ''' customer/supplier or plan of accounts, no value, no due date or one before the issue date.
    ''' </summary>
    Public Sub Validar_Conta()
        If Linha Is Nothing Then Throw New Campo_Obrigatorio_Branco("Conta")
        If Detalhe_Cli_For.Valor_Salvar Is Nothing OrElse Val(Detalhe_Cli_For.Valor_Salvar) = 0 Then
            Throw New Campo_Obrigatorio_Branco(If(Tipo_RecPag = Pagar_Receber.Pagar, "Fornecedor", "Cliente"))
        End If
        If Detalhe_Plano_Contas3.Valor_Salvar Is Nothing OrElse Val(Detalhe_Plano_Contas3.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano 3")
        If Linha.Valor_Total <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Not Linha.Data_Vencimento.HasValue Then Throw New Campo_Obrigatorio_Branco("Vencimento")
        If Linha.Data_Emissao.HasValue AndAlso Linha.Data_Vencimento.Value.Date < Linha.Data_Emissao.Value.Date Then
            Throw New Campo_Incorreto("Vencimento", "O vencimento não pode ser anterior à emissão.")
        End If
    End Sub

    ''' <summary>
    ''' The next Gravar_Linha corrects the data of an account already written (screen
    ''' Tela_Contas_Pagar_Receber_Lancamento_Correcao) instead of entering one; cleared by the save.
    ''' </summary>
    Public Property Corrigir_Dados As Boolean

    ''' <summary>
    ''' Checks the account (Validar_Conta) and writes it with the bank and card administrator chosen (Detalhe_Banco,
    ''' Detalhe_Cartao); an account typed with no base value takes its total. A
    ''' correction (Corrigir_Dados) writes only an account already written and not cancelled, with its values as they are.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar_Conta()
        If Corrigir_Dados Then
            If Linha.Ordem = 0 Then Throw New Campo_Incorreto("Conta", "Só contas já gravadas podem ser corrigidas.")
            If Linha.Situacao = Codigo(Situacao_Conta.Cancelada) Then Throw New Campo_Incorreto("Situação", "Contas canceladas não podem ser corrigidas.")
        ElseIf Linha.Valor_Base = 0 Then
            Linha.Valor_Base = Linha.Valor_Total
        End If
        Linha.Ordem_Banco = Ordem(Detalhe_Banco)
        Linha.Ordem_Administradora_Cartao = Ordem(Detalhe_Cartao)
        MyBase.Gravar_Linha()
        Corrigir_Dados = False
    End Sub

    ''' <summary>
    ''' Cancels the open account being edited with the reason typed (Motivo_Cancelamento). Raises
    ''' Campo_Obrigatorio_Branco (field Motivo) without a reason and Campo_Incorreto for an account not open.
    ''' </summary>
    Public Sub Cancelar_Conta()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("Conta", "Grave a conta antes de cancelá-la.")
        If String.IsNullOrWhiteSpace(Linha.Motivo_Cancelamento) Then Throw New Campo_Obrigatorio_Branco("Motivo")
        If Linha.Situacao <> Codigo(Situacao_Conta.Em_Aberto) Then Throw New Campo_Incorreto("Situação", "Só contas em aberto podem ser canceladas.")
        Linha.Situacao = Codigo(Situacao_Conta.Cancelada)
        Linha.Data_Cancelamento = Date.Today
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Puts a cancelled account back open. Raises Campo_Incorreto for an account that is not cancelled.</summary>
    Public Sub Reativar_Conta()
        If Linha Is Nothing OrElse Linha.Situacao <> Codigo(Situacao_Conta.Cancelada) Then
            Throw New Campo_Incorreto("Situação", "Só contas canceladas podem ser reativadas.")
        End If
        Linha.Situacao = Codigo(Situacao_Conta.Em_Aberto)
        Linha.Motivo_Cancelamento = Nothing
        Linha.Data_Cancelamento = Nothing
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Repeats the forecast account being edited for the next month: a new forecast account like it, due a month
    ''' later, which becomes the account edited. Raises Campo_Incorreto when the account is not a stored forecast.
    ''' </summary>
    Public Sub Gerar_Conta_Prevista()
        If Linha Is Nothing OrElse Linha.Ordem = 0 OrElse Not Linha.Conta_Prevista Then
            Throw New Campo_Incorreto("Conta Prevista", "Só uma conta prevista gravada pode ser repetida.")
        End If
        Dim Original = Linha
        Nova_Linha()
        With Linha
            .Conta_Prevista = True
            .Descricao = Original.Descricao
            .Tipo = Original.Tipo
            .Tipo_Conta = Original.Tipo_Conta
            .Valor_Base = Original.Valor_Base
            .Valor_Juros = Original.Valor_Juros
            .Valor_Multa = Original.Valor_Multa
            .Valor_Desconto = Original.Valor_Desconto
            .Valor_Protesto = Original.Valor_Protesto
            .Valor_Total = Original.Valor_Total
            .Ordem_Cli_For = Original.Ordem_Cli_For
            .Ordem_Plano_Contas3 = Original.Ordem_Plano_Contas3
            .Ordem_Centro_Custo = Original.Ordem_Centro_Custo
            .Ordem_Conta_Bancaria = Original.Ordem_Conta_Bancaria
            .Ordem_Filial = Original.Ordem_Filial
            .Data_Vencimento = If(Original.Data_Vencimento, Date.Today).AddMonths(1)
        End With
        Linha = Linha
        Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Where the account Ordem came from: the movement that made it (its financial order), or the account it was
    ''' passed on from.
    ''' </summary>
    Public Function Verifica_Origem_Repasse(Ordem As Integer) As Task(Of KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer))
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Conta = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem).FirstOrDefault()
                    If Conta Is Nothing Then Return New KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer)(Enum_Tela_Origem_Repasse.Financeiro, 0)
                    If Conta.Ordem_Financeiro_Relacao <> 0 Then Return New KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer)(Enum_Tela_Origem_Repasse.Financeiro, Conta.Ordem_Financeiro_Relacao)
                    If Conta.Ordem_Pai <> 0 Then Return New KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer)(Enum_Tela_Origem_Repasse.Movimento, Conta.Ordem_Pai)
                    Return New KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer)(Enum_Tela_Origem_Repasse.Financeiro, Conta.Ordem)
                End Using
            End Function)
    End Function

    ''' <summary>
    ''' Reads the CMC-7 line typed (Codigo_Digitavel) into the cheque of the account being typed: its bank
    ''' (Detalhe_Banco), number and key. False when it is not a valid line or its bank is not registered.
    ''' </summary>
    Public Function Ler_Codigo_Barras_Cheque() As Boolean
        If Linha Is Nothing Then Return False
        Dim Leitura As New Classe_Cheques
        If Not Leitura.Ler_Codigo_Barras(Codigo_Digitavel) Then Return False
        Dim Banco = Detalhe_Banco.Buscar("Codigo", Leitura.Banco)
        If Banco Is Nothing Then Banco = Detalhe_Banco.Buscar("Codigo", CInt(Leitura.Banco).ToString())
        If Banco Is Nothing Then Return False
        Detalhe_Banco.Valor_Salvar = Banco.Ordem
        Linha.Ordem_Banco = Banco.Ordem
        Linha.Cheque_Numero = Leitura.Numero_Cheque
        Linha.Cheque_Chave_Unica = Leitura.Chave_Unica
        Return True
    End Function

    ''' <summary>The movement whose financial order made the account Parcela (Nothing when it came from none).</summary>
    Public Function Localiza_Movimento(Parcela As IFinanceiro_Contas) As Movimento
        If Parcela Is Nothing Then Return Nothing
        Dim Ordem_Conta = Parcela.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Pai = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Pai).FirstOrDefault()
            If Pai = 0 Then Return Nothing
            Return Contexto.Set(Of Movimento)().AsNoTracking().Where(Function(M) M.Ordem_Financeiro = Pai).FirstOrDefault()
        End Using
    End Function

    ''' <summary>
    ''' The movement whose freight made the account Parcela: a freight account is not a child of the movement's
    ''' financial order (that is Localiza_Movimento) but related to it (Ordem_Financeiro_Relacao). Nothing when none.
    ''' </summary>
    Public Function Localiza_Movimento_Frete(Parcela As IFinanceiro_Contas) As Movimento
        If Parcela Is Nothing OrElse Parcela.Ordem_Financeiro_Relacao = 0 Then Return Nothing
        Dim Relacao = Parcela.Ordem_Financeiro_Relacao
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Movimento)().AsNoTracking().Where(Function(M) M.Ordem_Financeiro = Relacao).FirstOrDefault()
        End Using
    End Function

    ''' <summary>
    ''' Whether the account being edited may be corrected (Corrigir_Dados): only an account already written and
    ''' not cancelled. Raises Campo_Incorreto with the reason otherwise.
    ''' </summary>
    Public Sub Validar_Permissao_Para_Corrigir()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("Conta", "Só contas já gravadas podem ser corrigidas.")
        If Linha.Situacao = Codigo(Situacao_Conta.Cancelada) Then Throw New Campo_Incorreto("Situação", "Contas canceladas não podem ser corrigidas.")
    End Sub

    ''' <summary>The account, with its bank and card administrator (Detalhe_Banco, Detalhe_Cartao); its CNAB remittance file (Arquivo_Cnab) is read again with it.</summary>
    Public Overrides Property Linha As Financeiro_Contas
        Get
            Return MyBase.Linha
        End Get
        Set(value As Financeiro_Contas)
            MyBase.Linha = value
            If value IsNot Nothing Then
                Detalhe_Banco.Valor_Salvar = value.Ordem_Banco
                Detalhe_Cartao.Valor_Salvar = value.Ordem_Administradora_Cartao
            End If
            Envia_Propriedade_Alterada("Arquivo_Cnab")
        End Set
    End Property

    ''' <summary>The file of the CNAB remittance the account's slip was sent in ("" when it was not).</summary>
    Public ReadOnly Property Arquivo_Cnab As String
        Get
            If Linha Is Nothing OrElse Linha.Ordem = 0 Then Return ""
            Return Classe_Financeiro_Contas_Boletos.Arquivo_Remessa(Linha.Ordem)
        End Get
    End Property

    ''' <summary>The database this entry works on (its connection), for the slips made from it.</summary>
    Public ReadOnly Property Ambiente_Corrente As String
        Get
            Return Conexao
        End Get
    End Property

    ''' <summary>Reads the account Ordem again; Novo_Contexto: in a fresh context, dropping unsaved changes.</summary>
    Public Overloads Function Acha1(Ordem As Long, Novo_Contexto As Boolean) As Boolean
        Return Acha1(Ordem, Nothing, Novo_Contexto)
    End Function

    ''' <summary>Where the account in edition was passed on from (Verifica_Origem_Repasse), read by Pesquisar_Dados_Repasse_Cheque.</summary>
    Public Property Origem_Repasse As KeyValuePair(Of Enum_Tela_Origem_Repasse, Integer)

    ''' <summary>Reads where the cheque in edition was passed on from into Origem_Repasse (nothing to read without one).</summary>
    Public Async Function Pesquisar_Dados_Repasse_Cheque() As Task
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Function
        Origem_Repasse = Await Verifica_Origem_Repasse(Linha.Ordem)
        Envia_Propriedade_Alterada("Origem_Repasse")
    End Function

    ''' <summary>Takes the account chosen in the list into edition.</summary>
    Public Sub Edita_Item_Lista(Item As IFinanceiro_Contas)
        If Item Is Nothing Then Exit Sub
        Acha1(Item.Ordem, Nothing, True)
    End Sub

    ''' <summary>How many accounts were settled together with the account being edited (1 when settled alone or not settled).</summary>
    Public ReadOnly Property Total_Contas_Agrupadas As Integer
        Get
            If Linha Is Nothing OrElse Linha.Ordem_Formas_Recebimento_Pagamento = 0 Then Return 1
            Dim Registro = Linha.Ordem_Formas_Recebimento_Pagamento
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return Math.Max(1, Contexto.Set(Of Financeiro_Contas)().Count(Function(C) C.Ordem_Formas_Recebimento_Pagamento = Registro))
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Undoes the settlement of the account being edited and of those settled with it: they are open again without
    ''' what was paid, the accounts the settlement made (the rest of one paid in part, its cheques, card slips and
    ''' installments, the change kept as credit) and the settlement are deleted, and what else it wrote is reversed
    ''' (Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos: the credit it used given back, its credit, tab and
    ''' bank entries deleted, the unidentified bank entries it took in unidentified again); a title it returned to its
    ''' bank's debtor (Devolvido, with a custody/discount supplier) goes back to the bank: discounted when it was paid in
    ''' full (DESCONTADO), else in custody. Raises Campo_Incorreto when
    ''' the account was not settled or when an account or entry the settlement made was settled since.
    ''' </summary>
    Public Sub Desefetivar()
        If Linha Is Nothing OrElse Linha.Ordem_Formas_Recebimento_Pagamento = 0 Then
            Throw New Campo_Incorreto("Situação", "Esta conta não foi recebida ou paga por esta tela.")
        End If
        Dim Registro = Linha.Ordem_Formas_Recebimento_Pagamento
        Dim Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            Desfazer_Geradas(Contexto, Registro, "Contas geradas neste recebimento já foram baixadas; desfaça-as antes.")
            For Each Conta In Contas.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento = Registro).ToList()
                Dim No_Banco = Conta.Situacao = Codigo(Situacao_Conta.Devolvido) AndAlso Conta.Ordem_Fornecedor_Custodia_Desconto <> 0
                Conta.Valor_Pago -= Conta.Valor_Total_Cobrado
                Conta.Valor_Total_Cobrado = 0
                Conta.Valor_Juros = 0
                Conta.Valor_Multa = 0
                Conta.Valor_Desconto = 0
                Conta.Data_Pagamento = Nothing
                Conta.Situacao = If(No_Banco, Codigo(If(Conta.Valor_Pago >= Conta.Valor_Total, Situacao_Conta.DESCONTADO, Situacao_Conta.EM_CUSTODIA)), Aberto)
                Conta.Ordem_Formas_Recebimento_Pagamento = 0
            Next
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)().RemoveRange(
                Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)().Where(Function(F) F.Ordem_Formas_Recebimento_Pagamento = Registro).ToList())
            Dim Recebimento = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Find(Registro)
            If Recebimento IsNot Nothing Then Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Remove(Recebimento)
            Contexto.SaveChanges()
        End Using
        Acha1(Linha.Ordem, Nothing, True)
    End Sub

    ''' <summary>
    ''' Whether an account among those a settlement made (Geradas) was settled since, which keeps the settlement from
    ''' being undone: one no longer open or paid in part. The paid card account the settlement made already settled
    ''' (Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao.Gerar_Conta) is no such account: it has no settlement of
    ''' its own, which every later settlement writes (Ordem_Formas_Recebimento_Pagamento), and goes with the settlement.
    ''' </summary>
    Public Shared Function Baixadas_Desde(Geradas As IEnumerable(Of Financeiro_Contas)) As Boolean
        Dim Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Dim Efetivada = Codigo(Situacao_Conta.Efetivada)
        Return Geradas.Any(Function(C) (C.Situacao <> Aberto OrElse C.Valor_Pago <> 0) AndAlso
                                       Not (C.Situacao = Efetivada AndAlso C.Ordem_Formas_Recebimento_Pagamento = 0))
    End Function

    ''' <summary>
    ''' Removes, in Contexto, the accounts the settlement Registro made and reverses what else it wrote
    ''' (Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos); Campo_Incorreto (Mensagem) when one of those
    ''' accounts was settled since (Baixadas_Desde).
    ''' </summary>
    Public Shared Sub Desfazer_Geradas(Contexto As S9DbContext, Registro As Integer, Mensagem As String)
        Dim Contas = Contexto.Set(Of Financeiro_Contas)()
        Dim Geradas = Contas.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).ToList()
        If Baixadas_Desde(Geradas) Then Throw New Campo_Incorreto("Situação", Mensagem)
        Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos(Contexto, Registro, True)
        Contas.RemoveRange(Geradas)
    End Sub

    ''' <summary>A forecast account as the forecast list shows it.</summary>
    Public Class Conta_Prevista_Item
        Public Property Numero_Titulo As Integer
        Public Property Tipo_Titulo As String
        Public Property Fornece_Nome As String
        Public Property Prev_Venc As Date?
        Public Property Valor As Decimal
    End Class

    Private _Contas_Previstas As New ObservableCollection(Of Conta_Prevista_Item)

    ''' <summary>The open forecast accounts of the kind of the screen (Preencher_Contas_Previstas).</summary>
    Public Property Contas_Previstas As ObservableCollection(Of Conta_Prevista_Item)
        Get
            Return _Contas_Previstas
        End Get
        Set(value As ObservableCollection(Of Conta_Prevista_Item))
            _Contas_Previstas = value
            Envia_Propriedade_Alterada("Contas_Previstas")
        End Set
    End Property

    ''' <summary>Reads the open forecast accounts of the kind of the screen in the current branch, by due date, with their customer/supplier.</summary>
    Public Sub Preencher_Contas_Previstas()
        Dim Codigo_RecPag = Codigo_Pagar_Receber
        Dim Aberto = Codigo(Situacao_Conta.Em_Aberto)
        Dim Filial = Filial_Atual()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Previstas = (From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                             Where C.Conta_Prevista AndAlso C.Pagar_Receber = Codigo_RecPag AndAlso C.Situacao = Aberto AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial)
                             Group Join P In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals P.Ordem Into Pessoas = Group
                             From P In Pessoas.DefaultIfEmpty()
                             Order By C.Data_Vencimento, C.Ordem
                             Select C.Ordem, C.Tipo, P.Nome, C.Data_Vencimento, C.Valor_Total).ToList()
            Contas_Previstas = New ObservableCollection(Of Conta_Prevista_Item)(
                Previstas.Select(Function(C) New Conta_Prevista_Item With {.Numero_Titulo = C.Ordem, .Tipo_Titulo = Nome_Tipo(C.Tipo), .Fornece_Nome = C.Nome,
                                                                          .Prev_Venc = C.Data_Vencimento, .Valor = C.Valor_Total}))
        End Using
    End Sub

    ''' <summary>The name of a kind of account from its code (the code itself when it names none).</summary>
    Public Shared Function Nome_Tipo(Tipo As String) As String
        For Each Item As Tipos_Conta In [Enum].GetValues(GetType(Tipos_Conta))
            If Codigo(Item) = Tipo Then Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Item)
        Next
        Return Tipo
    End Function

    Private Shared Function Filial_Atual() As Integer
        Return If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
    End Function

    ''' <summary>How many accounts of the kind of the screen are still open in the current branch.</summary>
    Public ReadOnly Property Numero_Total_De_Contas_Pendentes As Integer
        Get
            Dim Codigo_RecPag = Codigo_Pagar_Receber
            Dim Aberto = Codigo(Situacao_Conta.Em_Aberto)
            Dim Filial = Filial_Atual()
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return Contexto.Set(Of Financeiro_Contas)().Count(Function(C) C.Pagar_Receber = Codigo_RecPag AndAlso C.Situacao = Aberto AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial))
            End Using
        End Get
    End Property

    ''' <summary>
    ''' The account whose settlement in the register covers the account Ordem_Conta: for an installment grouped by a
    ''' renegotiation, the grouping account (Ordem_Renegociado_Agrupado); else the account itself.
    ''' </summary>
    Public Function Retorna_Parcela_Filha(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Agrupadora As Integer = If(Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem = Ordem_Conta).Select(Function(C) C.Ordem_Renegociado_Agrupado).FirstOrDefault(), 0)
            Return If(Agrupadora <> 0, Agrupadora, Ordem_Conta)
        End Using
    End Function

    ''' <summary>How many accounts were made from the account Ordem_Conta (the installments it became).</summary>
    Public Function Retorna_Todas_Parcelas_Filhas(Ordem_Conta As Integer) As Integer
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Financeiro_Contas)().Count(Function(C) C.Ordem_Financeiro_Relacao = Ordem_Conta)
        End Using
    End Function

End Class
