Imports System.Data.Entity
Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The chart of accounts shown as a tree (screen Tela_Ver_Plano_Contas): the level 1 accounts, each with its level 2
''' accounts (Ordem_Plano_Contas1), each with its level 3 accounts (Ordem_Plano_Contas2), by code.
''' </summary>
Public Class Classe_Ver_Plano_Contas
    Inherits BindableBase

    Private _Lista_Plano_Contas As New ObservableCollection(Of Classe_Plano_Contas)

    Public Property Lista_Plano_Contas As ObservableCollection(Of Classe_Plano_Contas)
        Get
            Return _Lista_Plano_Contas
        End Get
        Set(value As ObservableCollection(Of Classe_Plano_Contas))
            SetProperty(_Lista_Plano_Contas, value)
        End Set
    End Property

    ''' <summary>
    ''' The tree of the accounts given. With a text, only the accounts whose name contains it stay, with the accounts
    ''' above them (an account found keeps all that is under it).
    ''' </summary>
    Public Shared Function Montar(Nivel1 As IEnumerable(Of Plano_Contas1), Nivel2 As IEnumerable(Of Plano_Contas2),
                                  Nivel3 As IEnumerable(Of Plano_Contas3), Optional Texto As String = "") As ObservableCollection(Of Classe_Plano_Contas)
        Dim Busca = If(Texto, "").Trim()
        Dim Contem = Function(Nome As String) Busca = "" OrElse If(Nome, "").IndexOf(Busca, StringComparison.OrdinalIgnoreCase) >= 0
        Dim Arvore As New ObservableCollection(Of Classe_Plano_Contas)
        For Each P1 In Nivel1.OrderBy(Function(P) P.Codigo)
            Dim No1 As New Classe_Plano_Contas With {.Plano_Conta = P1, .Codigo = P1.Codigo, .Nome = P1.Nome}
            Dim Achou1 = Contem(P1.Nome)
            For Each P2 In Nivel2.Where(Function(P) P.Ordem_Plano_Contas1 = P1.Ordem).OrderBy(Function(P) P.Codigo)
                Dim No2 As New Classe_Plano_Contas With {.Plano_Conta = P2, .Codigo = P2.Codigo, .Nome = P2.Nome}
                Dim Achou2 = Achou1 OrElse Contem(P2.Nome)
                For Each P3 In Nivel3.Where(Function(P) P.Ordem_Plano_Contas2 = P2.Ordem).OrderBy(Function(P) P.Codigo)
                    If Achou2 OrElse Contem(P3.Nome) Then No2.Plano_Contas_Filhos.Add(New Classe_Plano_Contas With {.Plano_Conta = P3, .Codigo = P3.Codigo, .Nome = P3.Nome})
                Next
                If Achou2 OrElse No2.Plano_Contas_Filhos.Count > 0 Then No1.Plano_Contas_Filhos.Add(No2)
            Next
            If Achou1 OrElse No1.Plano_Contas_Filhos.Count > 0 Then Arvore.Add(No1)
        Next
        Return Arvore
    End Function

    ''' <summary>Reads the chart of accounts into Lista_Plano_Contas (as Montar filters it by Texto).</summary>
    Public Sub Pesquisar(Texto As String)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Lista_Plano_Contas = Montar(Contexto.Set(Of Plano_Contas1)().AsNoTracking().ToList(), Contexto.Set(Of Plano_Contas2)().AsNoTracking().ToList(),
                                        Contexto.Set(Of Plano_Contas3)().AsNoTracking().ToList(), Texto)
        End Using
    End Sub

End Class
