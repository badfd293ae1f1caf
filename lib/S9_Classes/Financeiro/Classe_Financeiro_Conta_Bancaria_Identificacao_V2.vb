Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The identification of bank entries (screen BankAccountIdentificationScreen): the unidentified bank entries
''' are searched and chosen first (Controlador_Lancamentos_Nao_Identificados, Lista_Lancamentos_Nao_Identificados_Selecionados),
''' then the open receivables they pay (Controlador_Financeiro_Contas, Lista_Financeiro_Contas_Selecionados), of the
''' customer chosen (Detalhe_Cli_For). Gravar identifies them; Imprimir prints the entries chosen.
''' </summary>
Public Class Classe_Financeiro_Conta_Bancaria_Identificacao_V2
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Tela_Origem As Tela_De_Origem

    Public Sub New(Tela_Origem As Tela_De_Origem)
        _Tela_Origem = Tela_Origem
        Controlador_Financeiro_Contas = New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_Origem)
    End Sub

    ''' <summary>The screen the identification serves.</summary>
    Public ReadOnly Property Tela_Origem As Tela_De_Origem
        Get
            Return _Tela_Origem
        End Get
    End Property

    ''' <summary>The search of the bank entries to identify.</summary>
    Public ReadOnly Property Controlador_Lancamentos_Nao_Identificados As New Classe_Financeiro_Contas_Bancarias_Lancamentos_V2 With {.Apenas_Nao_Identificados = True}

    ''' <summary>The search of the accounts the entries pay.</summary>
    Public ReadOnly Property Controlador_Financeiro_Contas As Classe_Financeiro_Contas_v2

    ''' <summary>The customer the entries are identified as.</summary>
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The grids keep their selection while the lists are refilled.</summary>
    Public Property Manter_Selecao_Datagrid As Boolean = True

    Private _Lista_Lancamentos_Nao_Identificados_Selecionados As New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
    Public Property Lista_Lancamentos_Nao_Identificados_Selecionados As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Get
            Return _Lista_Lancamentos_Nao_Identificados_Selecionados
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos))
            SetProperty(_Lista_Lancamentos_Nao_Identificados_Selecionados, If(value, New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)))
        End Set
    End Property

    Private _Lista_Financeiro_Contas_Selecionados As New ObservableCollection(Of IFinanceiro_Contas)
    Public Property Lista_Financeiro_Contas_Selecionados As ObservableCollection(Of IFinanceiro_Contas)
        Get
            Return _Lista_Financeiro_Contas_Selecionados
        End Get
        Set(value As ObservableCollection(Of IFinanceiro_Contas))
            SetProperty(_Lista_Financeiro_Contas_Selecionados, If(value, New ObservableCollection(Of IFinanceiro_Contas)))
        End Set
    End Property

    ''' <summary>Starts over: no entry, account or customer chosen.</summary>
    Public Sub Limpar()
        Lista_Lancamentos_Nao_Identificados_Selecionados = New ObservableCollection(Of View_Financeiro_Contas_Bancarias_Lancamentos)
        Limpar_Contas_Selecionadas()
        Detalhe_Cli_For.Valor_Salvar = Nothing
        Detalhe_Cli_For.Valor_Chave = Nothing
        Detalhe_Cli_For.Valor_Detalhe = Nothing
    End Sub

    ''' <summary>Drops the accounts chosen, keeping the entries.</summary>
    Public Sub Limpar_Contas_Selecionadas()
        Lista_Financeiro_Contas_Selecionados = New ObservableCollection(Of IFinanceiro_Contas)
    End Sub

    ''' <summary>
    ''' Identifies the bank entries chosen with the accounts chosen: the entries become the customer's (Detalhe_Cli_For,
    ''' or the one customer of the accounts when none is chosen) and pay the accounts (Identificar), in one save.
    ''' </summary>
    Public Sub Gravar()
        If Lista_Lancamentos_Nao_Identificados_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Lançamentos")
        If Lista_Financeiro_Contas_Selecionados.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Contas")
        Dim Cli_For = If(Detalhe_Cli_For.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Cli_For.Valor_Salvar), 0, CInt(Detalhe_Cli_For.Valor_Salvar))
        If Cli_For = 0 Then
            Dim Clientes = Lista_Financeiro_Contas_Selecionados.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
            If Clientes.Count <> 1 OrElse Clientes(0) = 0 Then Throw New Campo_Incorreto("Cliente", "Escolha contas de um só cliente.")
            Cli_For = Clientes(0)
        End If
        Dim Ordens_Lancamentos = Lista_Lancamentos_Nao_Identificados_Selecionados.Select(Function(L) L.Ordem).ToList()
        Dim Ordens_Contas = Lista_Financeiro_Contas_Selecionados.Select(Function(C) C.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lancamentos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Where(Function(L) Ordens_Lancamentos.Contains(L.Ordem)).ToList()
            Dim Contas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens_Contas.Contains(C.Ordem)).ToList()
            Identificar(Lancamentos, Contas, Cli_For)
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' The entries become the customer Ordem_Cli_For's and their value pays the open accounts, the earliest due first,
    ''' each as far as the value goes: an account keeps the entry that paid it (and its bank account) and is settled on
    ''' the entry's date when paid in full.
    ''' </summary>
    Public Shared Sub Identificar(Lancamentos As IList(Of Financeiro_Contas_Bancarias_Lancamentos), Contas As IList(Of Financeiro_Contas), Ordem_Cli_For As Integer)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Abertas = Contas.Where(Function(C) C.Situacao = Aberto).OrderBy(Function(C) If(C.Data_Vencimento, Date.MaxValue)).ThenBy(Function(C) C.Ordem).ToList()
        For Each Lancamento In Lancamentos.OrderBy(Function(L) If(L.Data_Emissao, Date.MaxValue)).ThenBy(Function(L) L.Ordem)
            Lancamento.Ordem_Cli_For = Ordem_Cli_For
            For Each Conta In Classe_Financeiro_Credito_Lancamento.Repartir_Valor(Abertas, Lancamento.Valor).Select(Function(P) P.Conta)
                Conta.Ordem_Lancamento_Bancario = Lancamento.Ordem
                Conta.Ordem_Conta_Bancaria = Lancamento.Ordem_Conta_Bancaria
                If Conta.Valor_Pago >= Conta.Valor_Total Then
                    Conta.Valor_Total_Cobrado = Conta.Valor_Pago
                    Conta.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
                    Conta.Data_Pagamento = If(Lancamento.Data_Emissao, Date.Today)
                End If
            Next
        Next
    End Sub

    ''' <summary>Prints the bank entries chosen: account, dates, document, description and value, with the total.</summary>
    Public Sub Imprimir()
        Dim Modelo = New Modelo_Relatorio("Lançamentos Bancários a Identificar").
            Coluna("Codigo_Conta_Bancaria", "Conta").
            Coluna("Nome_Conta_Bancaria", "Nome da Conta").
            Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").
            Coluna("Numero_Documento", "Documento").
            Coluna("Descricao", "Descrição").
            Coluna("Credito_Debito", "C/D").
            Coluna("Valor", "Valor", "N2", True)
        Relatorio.Abrir(Lista_Lancamentos_Nao_Identificados_Selecionados.ToList(), Modelo)
    End Sub

End Class
