Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The accounts shown together from a link (Lista, in the accounts detail view): those made from an account (the
''' installments it became), those of the same financial order as it (Utilizando_Ordem_Pai), or the accounts given.
''' </summary>
Public Class Classe_Link_Varias_Contas
    Inherits S9Classe_Dados(Of View_Financeiro_Contas_Detalhes)

    Public Sub New(Ordem As Integer, Utilizando_Ordem_Pai As Boolean)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Dim Ordens As List(Of Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            If Utilizando_Ordem_Pai Then
                Dim Pai = Contas.Where(Function(C) C.Ordem = Ordem).Select(Function(C) C.Ordem_Pai).FirstOrDefault()
                Ordens = Contas.Where(Function(C) Pai <> 0 AndAlso C.Ordem_Pai = Pai).Select(Function(C) C.Ordem).ToList()
            Else
                Ordens = Contas.Where(Function(C) C.Ordem_Financeiro_Relacao = Ordem).Select(Function(C) C.Ordem).ToList()
            End If
        End Using
        Ler(Ordens)
    End Sub

    Public Sub New(Lista As IList(Of Financeiro_Contas))
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Ler(If(Lista, New List(Of Financeiro_Contas)).Select(Function(C) C.Ordem).ToList())
    End Sub

    Private Sub Ler(Ordens As List(Of Integer))
        Executa_Pesquisa(Contexto_Lista.Set(Of View_Financeiro_Contas_Detalhes)().Where(Function(V) Ordens.Contains(V.Ordem)).OrderBy(Function(V) V.Ordem), 1, False, True)
    End Sub

End Class
