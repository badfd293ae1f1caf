Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The service order situations an employee may use when his situations are limited, kept in table
''' Funcionarios_Situacoes_OS and listed as View_Funcionarios_Situacoes_OS rows (Ordem_Situacao_OS and
''' the situation's name). Adiciona_Situacao and Remove_Situacao change the list; Gravar writes it.
''' </summary>
Public Class Classe_Funcionarios_Situacoes_OS
    Inherits S9Classe_Dados(Of View_Funcionarios_Situacoes_OS)

    Private _Ordem_Lida As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of View_Funcionarios_Situacoes_OS)()
    End Sub

    ''' <summary>Lists the situations of the employee (Atualizar: read again).</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer, Atualizar As Boolean)
        _Ordem_Lida = Ordem_Funcionario
        Dim Itens As New List(Of View_Funcionarios_Situacoes_OS)
        If Ordem_Funcionario <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Lidas = (From R In Contexto.Set(Of Funcionarios_Situacoes_OS)()
                             Join S In Contexto.Set(Of Configuracoes_Ordem_Servico_Situacoes)() On S.Ordem Equals R.Ordem_Situacao_OS
                             Where R.Ordem_Funcionario = Ordem_Funcionario
                             Order By S.Nome_Situacao
                             Select New With {S.Ordem, S.Nome_Situacao}).ToList()
                For Each Situacao In Lidas
                    Itens.Add(New View_Funcionarios_Situacoes_OS With {.Ordem = Situacao.Ordem, .Ordem_Situacao_OS = Situacao.Ordem, .Nome_Situacao = Situacao.Nome_Situacao})
                Next
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Itens)
    End Sub

    ''' <summary>Adds the situation to the list; the message tells why it was not ("" when added).</summary>
    Public Function Adiciona_Situacao(Situacao As Configuracoes_Ordem_Servico_Situacoes) As String
        If Lista.Cast(Of View_Funcionarios_Situacoes_OS)().Any(Function(S) S.Ordem_Situacao_OS = Situacao.Ordem) Then
            Return "A situação " & Situacao.Nome_Situacao & " já está na lista."
        End If
        Lista.Add(New View_Funcionarios_Situacoes_OS With {.Ordem = Situacao.Ordem, .Ordem_Situacao_OS = Situacao.Ordem, .Nome_Situacao = Situacao.Nome_Situacao})
        Return ""
    End Function

    ''' <summary>Takes the situation out of the list.</summary>
    Public Sub Remove_Situacao(Ordem_Situacao_OS As Integer)
        Dim Item = Lista.Cast(Of View_Funcionarios_Situacoes_OS)().FirstOrDefault(Function(S) S.Ordem_Situacao_OS = Ordem_Situacao_OS)
        If Item IsNot Nothing Then Lista.Remove(Item)
    End Sub

    ''' <summary>Writes the list as the situations of the employee (Ordem_Anterior: the key the list was read with, 0 for a new employee).</summary>
    Public Sub Gravar(Ordem_Funcionario As Integer, Ordem_Anterior As Integer)
        If Ordem_Funcionario = 0 OrElse Ordem_Anterior <> _Ordem_Lida Then Exit Sub
        Dim Ordens = Lista.Cast(Of View_Funcionarios_Situacoes_OS)().Select(Function(S) S.Ordem_Situacao_OS).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Funcionarios_Situacoes_OS)()
            Dim Gravadas = Tabela.Where(Function(R) R.Ordem_Funcionario = Ordem_Funcionario).ToList()
            Tabela.RemoveRange(Gravadas.Where(Function(R) Not Ordens.Contains(R.Ordem_Situacao_OS)))
            For Each Ordem In Ordens.Where(Function(O) Not Gravadas.Any(Function(R) R.Ordem_Situacao_OS = O))
                Tabela.Add(New Funcionarios_Situacoes_OS With {.Ordem_Funcionario = Ordem_Funcionario, .Ordem_Situacao_OS = Ordem})
            Next
            Contexto.SaveChanges()
        End Using
        _Ordem_Lida = Ordem_Funcionario
    End Sub

End Class
