Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The identification of bank entries (screen BankAccountIdentificationScreen, J074): the unidentified bank entries
''' are searched and chosen first (Controlador_Lancamentos_Nao_Identificados, Lista_Lancamentos_Nao_Identificados_Selecionados),
''' then the open receivables they pay (Controlador_Financeiro_Contas, Lista_Financeiro_Contas_Selecionados), of the
''' customer chosen (Detalhe_Cli_For). Imprimir prints the entries chosen.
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
    Public ReadOnly Property Controlador_Lancamentos_Nao_Identificados As New Classe_Financeiro_Contas_Bancarias_Lancamentos_V2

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
