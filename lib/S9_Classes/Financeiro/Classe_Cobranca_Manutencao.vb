Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The collection of overdue accounts (J081), as the account and customer screens read it: the collection steps
''' taken on an account (View_Financeiro_Cobranca_Passos, by Ordem_Conta_Pagar, its branch and kind), its history,
''' and the summary of the accounts chosen (Resumo).
''' </summary>
Public Class Classe_Cobranca_Manutencao
    Inherits BindableBase

    ''' <summary>What the accounts chosen add up to.</summary>
    Public Class Resumo_Contas
        Public Property Quantidade As Integer
        Public Property Clientes As Integer
        Public Property Valor_Total As Decimal
        Public Property Vencimento_Mais_Antigo As Date?
    End Class

    Private _Lista_Passos_Conta As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Lista_Historico_Cobranca As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Resumo As New Resumo_Contas

    ''' <summary>The collection steps of the account read by Ler_Itens_Passos_Cobranca_Conta.</summary>
    Public Property Lista_Passos_Conta As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Passos_Conta
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Passos_Conta, value)
        End Set
    End Property

    ''' <summary>The history read by Ler_Historico_Cobranca or Carrega_Historicos_Conta.</summary>
    Public Property Lista_Historico_Cobranca As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Historico_Cobranca
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Historico_Cobranca, value)
        End Set
    End Property

    Public Property Resumo As Resumo_Contas
        Get
            Return _Resumo
        End Get
        Set(value As Resumo_Contas)
            SetProperty(_Resumo, value)
        End Set
    End Property

    Private Shared Function Ler_Passos(Filtro As Linq.Expressions.Expression(Of Func(Of View_Financeiro_Cobranca_Passos, Boolean))) As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return New ObservableCollection(Of View_Financeiro_Cobranca_Passos)(
                Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking().Where(Filtro).OrderBy(Function(P) P.ID).ThenBy(Function(P) P.Ordem).ToList())
        End Using
    End Function

    ''' <summary>The steps of the account Ordem_Conta (of that branch and kind when given).</summary>
    Private Shared Function Passos_Da_Conta(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Dim Tipo = If(Tipo_Conta, "")
        Return Ler_Passos(Function(P) P.Ordem_Conta_Pagar = Ordem_Conta AndAlso (Ordem_Filial = 0 OrElse P.Ordem_Filial_Conta_Pagar = Ordem_Filial) AndAlso
                                     (Tipo = "" OrElse P.Tipo_Conta_Pagar = Tipo))
    End Function

    ''' <summary>Reads into Lista_Passos_Conta the collection steps of the account Ordem_Conta.</summary>
    Public Function Ler_Itens_Passos_Cobranca_Conta(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As Task
        Return Task.Run(Sub() Lista_Passos_Conta = Passos_Da_Conta(Ordem_Conta, Ordem_Filial, Tipo_Conta))
    End Function

    ''' <summary>Reads into Lista_Historico_Cobranca the collection history of the account Ordem_Conta.</summary>
    Public Function Ler_Historico_Cobranca(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As Task
        Return Task.Run(Sub() Lista_Historico_Cobranca = Passos_Da_Conta(Ordem_Conta, Ordem_Filial, Tipo_Conta))
    End Function

    ''' <summary>Reads into Lista_Historico_Cobranca the history recorded under the collection account Ordem_Conta.</summary>
    Public Function Carrega_Historicos_Conta(Ordem_Conta As Integer) As Task
        Return Task.Run(Sub() Lista_Historico_Cobranca = Ler_Passos(Function(P) P.Ordem_Conta = Ordem_Conta))
    End Function

    ''' <summary>The summary (Resumo) of the accounts chosen: how many, of how many customers, their total and the oldest due date.</summary>
    Public Function Gera_Resumo_Contas_Selecionadas(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos)) As Task
        Dim Lista = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).Where(Function(C) C IsNot Nothing).ToList()
        Return Task.Run(Sub() Resumo = Resumir(Lista))
    End Function

    Private Shared Function Resumir(Contas As IList(Of View_Financeiro_Cobranca_Passos)) As Resumo_Contas
        Dim Distintas = Contas.GroupBy(Function(C) New With {Key C.Ordem_Conta_Pagar, Key C.Ordem_Filial_Conta_Pagar, Key C.Tipo_Conta_Pagar}).Select(Function(G) G.First()).ToList()
        Return New Resumo_Contas With {
            .Quantidade = Distintas.Count,
            .Clientes = Distintas.Select(Function(C) C.Ordem_Cli_For).Distinct().Count(),
            .Valor_Total = Distintas.Sum(Function(C) C.Valor_Base),
            .Vencimento_Mais_Antigo = Distintas.Where(Function(C) C.Data_Vencimento.HasValue).Select(Function(C) C.Data_Vencimento).Min()}
    End Function

End Class
