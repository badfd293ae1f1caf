Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The branches allowed to use one operation (table Operacoes_Filiais), listed as
''' View_Operacoes_Filiais rows (Ordem and Codigo of the branch). The list is changed in memory by
''' Adicionar and Remover and written by Gravar; an operation with no branch is allowed in all.
''' </summary>
Public Class Classe_Operacoes_Filiais
    Inherits S9Classe_Dados(Of View_Operacoes_Filiais)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of View_Operacoes_Filiais)()
    End Sub

    ''' <summary>The branches of the list in code order (what the screen shows).</summary>
    Public ReadOnly Property Lista_Ordenada As List(Of View_Operacoes_Filiais)
        Get
            Return Lista.Cast(Of View_Operacoes_Filiais)().OrderBy(Function(F) F.Codigo.PadLeft(10, "0"c)).ToList()
        End Get
    End Property

    ''' <summary>Lists the branches allowed to use the operation Ordem_Operacao.</summary>
    Public Overloads Sub Pesquisar(Ordem_Operacao As Integer)
        Dim Itens As New List(Of View_Operacoes_Filiais)
        If Ordem_Operacao <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Itens = (From O In Contexto.Set(Of Operacoes_Filiais)()
                         Join F In Contexto.Set(Of Filiais)() On F.Ordem Equals O.Ordem_Filial
                         Where O.Ordem_Operacao = Ordem_Operacao
                         Select New With {F.Ordem, F.Codigo}).ToList().
                         Select(Function(F) New View_Operacoes_Filiais With {.Ordem = F.Ordem, .Codigo = F.Codigo}).ToList()
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Itens)
        Envia_Propriedade_Alterada("Lista_Ordenada")
    End Sub

    ''' <summary>Adds the branch to the list; False when it is there already.</summary>
    Public Function Adicionar(Filial As Filiais) As Boolean
        If Lista.Cast(Of View_Operacoes_Filiais)().Any(Function(F) F.Ordem = Filial.Ordem) Then Return False
        Lista.Add(New View_Operacoes_Filiais With {.Ordem = Filial.Ordem, .Codigo = Filial.Codigo})
        Return True
    End Function

    ''' <summary>Takes the branch of code Codigo out of the list.</summary>
    Public Sub Remover(Codigo As String)
        For Each Item In Lista.Cast(Of View_Operacoes_Filiais)().Where(Function(F) F.Codigo = Codigo).ToList()
            Lista.Remove(Item)
        Next
    End Sub

    ''' <summary>Writes the list as the branches of the operation Ordem_Operacao.</summary>
    Public Sub Gravar(Ordem_Operacao As Integer)
        Dim Ordens = Lista.Cast(Of View_Operacoes_Filiais)().Select(Function(F) F.Ordem).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Operacoes_Filiais)()
            Dim Gravadas = Tabela.Where(Function(O) O.Ordem_Operacao = Ordem_Operacao).ToList()
            Tabela.RemoveRange(Gravadas.Where(Function(O) Not Ordens.Contains(O.Ordem_Filial)))
            For Each Ordem In Ordens.Where(Function(F) Not Gravadas.Any(Function(O) O.Ordem_Filial = F))
                Tabela.Add(New Operacoes_Filiais With {.Ordem_Operacao = Ordem_Operacao, .Ordem_Filial = Ordem})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
