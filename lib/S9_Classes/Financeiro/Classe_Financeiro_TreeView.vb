Imports System.Collections.ObjectModel
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' A node of the account tree (UC_Financeiro_Visualizar_TreeView): one account with the accounts made from it
''' (Sub_Items). Tipo_Lista: "R" for an account renegotiated or grouped into another (its details open that
''' renegotiation), "RD" for the grouping account at the top of a renegotiation shown (its details step back), ""
''' otherwise. Selecionada marks the account the tree was opened for.
''' </summary>
Public Class Classe_Financeiro_TreeView
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Property Ordem_Conta As Integer
    Public Property Ordem_Pai As Integer
    Public Property Ordem_Renegociado_Agrupado As Integer
    Public Property Tela_Origem As Tela_De_Origem
    Public Property Tipo_Lista As String = ""
    Public Property Descricao As String
    Public Property Data_Vencimento As Date?
    Public Property Valor_Total As Decimal
    Public Property Situacao As String
    Public Property Sub_Items As New ObservableCollection(Of Classe_Financeiro_TreeView)

    Private _Selecionada As Boolean
    Public Property Selecionada As Boolean
        Get
            Return _Selecionada
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionada, value)
        End Set
    End Property

    ''' <summary>The node of an account (its origin read from the code it keeps, Tela_Origem).</summary>
    Public Shared Function Da_Conta(Conta As Financeiro_Contas) As Classe_Financeiro_TreeView
        Dim Origem As Tela_De_Origem
        [Enum].TryParse(If(Conta.Tela_Origem, ""), Origem)
        Dim Agrupado = If(Conta.Ordem_Renegociado_Agrupado, 0)
        Return New Classe_Financeiro_TreeView With {.Ordem_Conta = Conta.Ordem, .Ordem_Pai = Conta.Ordem_Pai, .Ordem_Renegociado_Agrupado = Agrupado,
            .Tela_Origem = Origem, .Tipo_Lista = If(Agrupado <> 0, "R", ""), .Descricao = Conta.Descricao, .Data_Vencimento = Conta.Data_Vencimento,
            .Valor_Total = Conta.Valor_Total, .Situacao = Nome_Situacao(Conta.Situacao)}
    End Function

    Private Shared Function Nome_Situacao(Codigo As String) As String
        For Each Situacao As Situacao_Conta In [Enum].GetValues(GetType(Situacao_Conta))
            If CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao)) = Codigo Then Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Situacao)
        Next
        Return Codigo
    End Function

End Class
