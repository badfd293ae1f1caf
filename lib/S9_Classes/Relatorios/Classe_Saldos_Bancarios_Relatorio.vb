Imports System.Collections.ObjectModel
Imports System.Windows
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the balances of the bank accounts chosen (Tamanhos_Saldo_Conta): for each one what came in and went
''' out in its entries (Financeiro_Contas_Bancarias_Lancamentos) and the balance; with Saldo_Bloqueado the balance
''' is split into the released part (entries matched with the bank statement) and the blocked part (the others).
''' Pesquisar_Saldos_Contas reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Saldos_Bancarios_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public Sub New(Saldo_Bloqueado As Boolean)
        Me.Saldo_Bloqueado = Saldo_Bloqueado
    End Sub

    Public ReadOnly Property Saldo_Bloqueado As Boolean

    ''' <summary>The active bank accounts offered.</summary>
    Public ReadOnly Property Lista_Contas_Bancarias As New ObservableCollection(Of Contas_Bancarias)

    ''' <summary>The accounts chosen for the report.</summary>
    Public ReadOnly Property Tamanhos_Saldo_Conta As New List(Of Contas_Bancarias)

    ''' <summary>The balances read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Saldo_Bancario)

    ''' <summary>Lists the active bank accounts, by name.</summary>
    Public Sub Adiciona_Contas_Bancarias()
        Lista_Contas_Bancarias.Clear()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Conta In Contexto.Set(Of Contas_Bancarias)().AsNoTracking().Where(Function(C) Not C.Inativo).OrderBy(Function(C) C.Nome).ToList()
                Lista_Contas_Bancarias.Add(Conta)
            Next
        End Using
    End Sub

    ''' <summary>The balance of each account from its entries (credits in, debits out; released when matched with the statement).</summary>
    Public Shared Function Saldos(Contas As IEnumerable(Of Contas_Bancarias), Lancamentos As IEnumerable(Of Financeiro_Contas_Bancarias_Lancamentos)) As List(Of Linha_Saldo_Bancario)
        Dim Credito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Credito)
        Dim Valor = Function(L As Financeiro_Contas_Bancarias_Lancamentos) If(L.Credito_Debito = Credito, L.Valor, -L.Valor)
        Return (From C In Contas
                Let Da_Conta = Lancamentos.Where(Function(L) L.Ordem_Conta_Bancaria = C.Ordem).ToList()
                Select New Linha_Saldo_Bancario With {
                    .Codigo = C.Codigo, .Nome = C.Nome,
                    .Creditos = Da_Conta.Where(Function(L) L.Credito_Debito = Credito).Sum(Function(L) L.Valor),
                    .Debitos = Da_Conta.Where(Function(L) L.Credito_Debito <> Credito).Sum(Function(L) L.Valor),
                    .Saldo = Da_Conta.Sum(Valor),
                    .Saldo_Liberado = Da_Conta.Where(Function(L) L.Consolidado).Sum(Valor),
                    .Saldo_Bloqueado = Da_Conta.Where(Function(L) Not L.Consolidado).Sum(Valor)}).ToList()
    End Function

    ''' <summary>Reads the balances of the accounts chosen; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Saldos_Contas()
        If Tamanhos_Saldo_Conta.Count = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Contas Bancarias", "Selecione ao menos uma conta para imprimir o relatório.")
        Dim Erro As Exception = Nothing
        Try
            Dim Ordens = Tamanhos_Saldo_Conta.Select(Function(C) C.Ordem).ToList()
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lancamentos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().AsNoTracking().Where(Function(L) Ordens.Contains(L.Ordem_Conta_Bancaria)).ToList()
                Linhas = Saldos(Tamanhos_Saldo_Conta.OrderBy(Function(C) C.Nome), Lancamentos)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the balances read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio(If(Saldo_Bloqueado, "Saldos Liberados e Bloqueados das Contas", "Saldos das Contas Bancárias"))
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Conta").Coluna("Creditos", "Entradas", "N2", True).Coluna("Debitos", "Saídas", "N2", True)
        If Saldo_Bloqueado Then Layout.Coluna("Saldo_Liberado", "Liberado", "N2", True).Coluna("Saldo_Bloqueado", "Bloqueado", "N2", True)
        Layout.Coluna("Saldo", "Saldo", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Data") With {.Text = Date.Today.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
