Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The entry or exit operations an employee may use when his operations are limited, kept in table
''' Funcionarios_Operacoes and listed as rows T (View_Funcionarios_Operacoes_Entrada or _Saida:
''' code and name of the operation). Adiciona_Operacao and Remove_Operacao change the list; Gravar
''' writes it for the employee.
''' </summary>
Public Class Classe_Funcionarios_Operacoes(Of T As {Class, New})
    Inherits S9Classe_Dados(Of T)

    Private ReadOnly _Entrada_Saida As String
    Private _Ordem_Lida As Integer

    ''' <summary>Entrada_Saida: "E" for the entry operations, "S" for the exit ones.</summary>
    Public Sub New(Entrada_Saida As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Entrada_Saida = Entrada_Saida
        Inicia_Lista_Nao_Editavel(Of T)()
    End Sub

    ''' <summary>Lists the operations of the direction the employee may use (Atualizar: read again).</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer, Atualizar As Boolean)
        Dim Itens As New List(Of T)
        _Ordem_Lida = Ordem_Funcionario
        If Ordem_Funcionario <> 0 Then
            Dim Direcao = _Entrada_Saida
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Lidas = (From R In Contexto.Set(Of Funcionarios_Operacoes)()
                             Join O In Contexto.Set(Of Operacoes)() On O.Ordem Equals R.Ordem_Operacao
                             Where R.Ordem_Funcionario = Ordem_Funcionario AndAlso O.Entrada_Saida = Direcao
                             Order By O.Codigo
                             Select New With {O.Ordem, O.Codigo, O.Nome}).ToList()
                For Each Operacao In Lidas
                    Itens.Add(Nova_Linha_Operacao(Operacao.Ordem, Operacao.Codigo, Operacao.Nome, Ordem_Funcionario))
                Next
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Itens)
    End Sub

    Private Shared Function Nova_Linha_Operacao(Ordem_Operacao As Integer, Codigo As String, Nome As String, Ordem_Funcionario As Integer) As T
        Dim Item As New T
        Atribuir(Item, "Ordem", Ordem_Operacao)
        Atribuir(Item, "Ordem_Operacao", Ordem_Operacao)
        Atribuir(Item, "Ordem_Funcionario", Ordem_Funcionario)
        Atribuir(Item, "Codigo_Operacao", Codigo)
        Atribuir(Item, "Nome_Operacao", Nome)
        Return Item
    End Function

    Private Shared Sub Atribuir(Item As T, Campo As String, Valor As Object)
        Dim Propriedade = GetType(T).GetProperty(Campo)
        If Propriedade IsNot Nothing Then Propriedade.SetValue(Item, Valor, Nothing)
    End Sub

    Private Shared Function Ler(Item As Object, Campo As String) As Object
        Return GetType(T).GetProperty(Campo).GetValue(Item, Nothing)
    End Function

    ''' <summary>Adds the operation to the list; the message tells why it was not ("" when added).</summary>
    Public Function Adiciona_Operacao(Codigo As String, Nome As String, Ordem_Operacao As Integer) As String
        If _Ordem_Lida = 0 Then Return "Grave o funcionário antes de incluir operações."
        If Lista.Cast(Of Object)().Any(Function(O) CInt(Ler(O, "Ordem")) = Ordem_Operacao) Then Return "A operação " & Codigo & " - " & Nome & " já está na lista."
        Lista.Add(Nova_Linha_Operacao(Ordem_Operacao, Codigo, Nome, _Ordem_Lida))
        Return ""
    End Function

    ''' <summary>Takes the operation of code Codigo out of the list; the message tells why not ("" when taken).</summary>
    Public Function Remove_Operacao(Codigo As String, Nome As String) As String
        Dim Item = Lista.Cast(Of Object)().FirstOrDefault(Function(O) CStr(Ler(O, "Codigo_Operacao")) = Codigo)
        If Item Is Nothing Then Return "A operação " & Codigo & " - " & Nome & " não está na lista."
        Lista.Remove(Item)
        Return ""
    End Function

    ''' <summary>Writes the list as the operations of the direction of the employee (only when it is his list that was read).</summary>
    Public Sub Gravar(Ordem_Funcionario As Integer)
        If Ordem_Funcionario = 0 OrElse Ordem_Funcionario <> _Ordem_Lida Then Exit Sub
        Dim Ordens = Lista.Cast(Of Object)().Select(Function(O) CInt(Ler(O, "Ordem"))).Distinct().ToList()
        Dim Direcao = _Entrada_Saida
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Funcionarios_Operacoes)()
            Dim Da_Direcao = Contexto.Set(Of Operacoes)().Where(Function(O) O.Entrada_Saida = Direcao).Select(Function(O) O.Ordem)
            Dim Gravadas = Tabela.Where(Function(R) R.Ordem_Funcionario = Ordem_Funcionario AndAlso Da_Direcao.Contains(R.Ordem_Operacao)).ToList()
            Tabela.RemoveRange(Gravadas.Where(Function(R) Not Ordens.Contains(R.Ordem_Operacao)))
            For Each Ordem In Ordens.Where(Function(O) Not Gravadas.Any(Function(R) R.Ordem_Operacao = O))
                Tabela.Add(New Funcionarios_Operacoes With {.Ordem_Funcionario = Ordem_Funcionario, .Ordem_Operacao = Ordem})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
