Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The account tree of UC_Financeiro_Visualizar_TreeView: Pesquisar shows the accounts read for the account asked
''' (Contas, Ordem_Conta), each with the accounts made from it (Ordem_Financeiro_Relacao) under it; a renegotiation
''' (Pesquisa_Renegociacao_Selecionada) shows the grouping account over the accounts grouped into it and those made
''' from it; Pesquisa_Origem_Parcela_Agrupada shows the accounts of a financial order.
''' </summary>
Public Class Classe_Financeiro_Visualizar_TreeView
    Inherits JaltaRio_Classe_Dados.BindableBase

    ''' <summary>The account the tree was opened for.</summary>
    Public Property Ordem_Conta As Integer
    ''' <summary>The accounts read for it (the account with those related to it).</summary>
    Public Property Contas As New List(Of Financeiro_Contas)

    Private _Arvore_Principal As New ObservableCollection(Of Classe_Financeiro_TreeView)
    Public Property Arvore_Principal As ObservableCollection(Of Classe_Financeiro_TreeView)
        Get
            Return _Arvore_Principal
        End Get
        Set(value As ObservableCollection(Of Classe_Financeiro_TreeView))
            SetProperty(_Arvore_Principal, value)
        End Set
    End Property

    ''' <summary>Shows the accounts read, with the account asked marked.</summary>
    Public Sub Pesquisar()
        Arvore_Principal = Montar_Arvore(Contas, Nothing)
        Seleciona_Parcela(Arvore_Principal)
    End Sub

    ''' <summary>
    ''' The accounts as a tree: each under the account it was made from when that one is among them (the others at the
    ''' top), in due date order; Topo (when given) is put over them all.
    ''' </summary>
    Public Shared Function Montar_Arvore(Lista As IEnumerable(Of Financeiro_Contas), Topo As Classe_Financeiro_TreeView) As ObservableCollection(Of Classe_Financeiro_TreeView)
        Dim Ordenadas = Lista.GroupBy(Function(C) C.Ordem).Select(Function(G) G.First()).OrderBy(Function(C) C.Data_Vencimento).ThenBy(Function(C) C.Ordem).ToList()
        Dim Nos = Ordenadas.ToDictionary(Function(C) C.Ordem, Function(C) Classe_Financeiro_TreeView.Da_Conta(C))
        Dim Raizes As New ObservableCollection(Of Classe_Financeiro_TreeView)
        For Each Conta In Ordenadas
            Dim Pai As Classe_Financeiro_TreeView = Nothing
            If Conta.Ordem_Financeiro_Relacao <> 0 AndAlso Conta.Ordem_Financeiro_Relacao <> Conta.Ordem AndAlso Nos.TryGetValue(Conta.Ordem_Financeiro_Relacao, Pai) Then
                Pai.Sub_Items.Add(Nos(Conta.Ordem))
            Else
                Raizes.Add(Nos(Conta.Ordem))
            End If
        Next
        If Topo Is Nothing Then Return Raizes
        For Each No In Raizes
            Topo.Sub_Items.Add(No)
        Next
        Return New ObservableCollection(Of Classe_Financeiro_TreeView) From {Topo}
    End Function

    ''' <summary>Marks, among the nodes given and those under them, the account the tree was opened for.</summary>
    Public Sub Seleciona_Parcela(Parcelas As IEnumerable(Of Classe_Financeiro_TreeView))
        If Parcelas Is Nothing Then Exit Sub
        For Each No In Parcelas
            No.Selecionada = (No.Ordem_Conta = Ordem_Conta)
            Seleciona_Parcela(No.Sub_Items)
        Next
    End Sub

    ''' <summary>
    ''' The renegotiation an account went into: its grouping account (marked "RD") over the accounts grouped into it and
    ''' those made from it.
    ''' </summary>
    Public Function Pesquisa_Renegociacao_Selecionada(Conta As Classe_Financeiro_TreeView) As ObservableCollection(Of Classe_Financeiro_TreeView)
        Dim Grupo = If(Conta.Ordem_Renegociado_Agrupado <> 0, Conta.Ordem_Renegociado_Agrupado, Conta.Ordem_Conta)
        Using Contexto = Conectar()
            Dim Agrupadora = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Grupo)
            Dim Ligadas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) C.Ordem <> Grupo AndAlso (C.Ordem_Renegociado_Agrupado = Grupo OrElse C.Ordem_Financeiro_Relacao = Grupo)).ToList()
            Dim Topo As Classe_Financeiro_TreeView = Nothing
            If Agrupadora IsNot Nothing Then
                Topo = Classe_Financeiro_TreeView.Da_Conta(Agrupadora)
                Topo.Tipo_Lista = "RD"
            End If
            ' The accounts grouped into it keep their own grouping mark; under it they are not opened again.
            For Each Ligada In Ligadas
                If Ligada.Ordem_Renegociado_Agrupado = Grupo Then Ligada.Ordem_Renegociado_Agrupado = Nothing
                If Ligada.Ordem_Financeiro_Relacao = Grupo Then Ligada.Ordem_Financeiro_Relacao = 0
            Next
            Return Montar_Arvore(Ligadas, Topo)
        End Using
    End Function

    ''' <summary>The accounts of the financial order Ordem_Pai (the level a grouped installment came from).</summary>
    Public Function Pesquisa_Origem_Parcela_Agrupada(Ordem_Pai As Integer) As ObservableCollection(Of Classe_Financeiro_TreeView)
        Using Contexto = Conectar()
            Return Montar_Arvore(Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) Ordem_Pai <> 0 AndAlso C.Ordem_Pai = Ordem_Pai).ToList(), Nothing)
        End Using
    End Function

    Private Shared Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

End Class
