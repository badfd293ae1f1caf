Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The employees who may move a bank account whose movement is restricted (table Contas_Bancarias_Funcionarios):
''' Lista shows them (View_Contas_Bancarias_Funcionarios, with code and name); employees are added from a search
''' and removed by code, and Gravar writes the list of the account.
''' </summary>
Public Class Classe_Contas_Bancarias_Funcionarios
    Inherits S9Classe_Dados(Of Contas_Bancarias_Funcionarios)

    Private ReadOnly _Funcionarios As New List(Of View_Contas_Bancarias_Funcionarios)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Atualizar_Lista()
    End Sub

    ''' <summary>Reads the employees of the account Ordem_Conta_Bancaria (none for a new account).</summary>
    Public Sub Carregar(Ordem_Conta_Bancaria As Integer)
        _Funcionarios.Clear()
        If Ordem_Conta_Bancaria <> 0 Then
            Dim Gravados = Contexto_Lista.Set(Of Contas_Bancarias_Funcionarios)().Where(Function(F) F.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria).ToList()
            Dim Ordens = Gravados.Select(Function(F) F.Ordem_Funcionario).ToList()
            Dim Funcionarios = Contexto_Lista.Set(Of Funcionarios)().Where(Function(F) Ordens.Contains(F.Ordem)).ToList()
            For Each Gravado In Gravados
                Dim Funcionario = Funcionarios.FirstOrDefault(Function(F) F.Ordem = Gravado.Ordem_Funcionario)
                _Funcionarios.Add(New View_Contas_Bancarias_Funcionarios With {.Ordem = Gravado.Ordem, .Ordem_Conta_Bancaria = Ordem_Conta_Bancaria,
                                  .Ordem_Funcionario = Gravado.Ordem_Funcionario,
                                  .Codigo_Funcionario = If(Funcionario Is Nothing, "", Funcionario.Codigo),
                                  .Nome_Funcionario = If(Funcionario Is Nothing, "", Funcionario.Nome)})
            Next
        End If
        Atualizar_Lista()
    End Sub

    Private Sub Atualizar_Lista()
        Inicia_Lista_Nao_Editavel(_Funcionarios.OrderBy(Function(F) F.Nome_Funcionario).ToList())
    End Sub

    ''' <summary>The employees listed.</summary>
    Public ReadOnly Property Funcionarios As IList(Of View_Contas_Bancarias_Funcionarios)
        Get
            Return _Funcionarios.AsReadOnly()
        End Get
    End Property

    ''' <summary>Adds the employees chosen that are not in the list yet.</summary>
    Public Sub Adiciona_Funcionarios(Selecionados As IEnumerable(Of Funcionarios))
        For Each Funcionario In Selecionados
            If _Funcionarios.Any(Function(F) F.Ordem_Funcionario = Funcionario.Ordem) Then Continue For
            _Funcionarios.Add(New View_Contas_Bancarias_Funcionarios With {.Ordem_Funcionario = Funcionario.Ordem,
                              .Codigo_Funcionario = Funcionario.Codigo, .Nome_Funcionario = Funcionario.Nome})
        Next
        Atualizar_Lista()
    End Sub

    ''' <summary>Takes the employee of code Codigo_Funcionario off the list.</summary>
    Public Sub Remove_Funcionario(Codigo_Funcionario As String)
        _Funcionarios.RemoveAll(Function(F) F.Codigo_Funcionario = Codigo_Funcionario)
        Atualizar_Lista()
    End Sub

    ''' <summary>Writes the list as the employees of the account Ordem_Conta_Bancaria (those taken off are deleted).</summary>
    Public Sub Gravar(Ordem_Conta_Bancaria As Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conjunto = Contexto.Set(Of Contas_Bancarias_Funcionarios)()
            Dim Gravados = Conjunto.Where(Function(F) F.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria).ToList()
            For Each Gravado In Gravados.Where(Function(G) Not _Funcionarios.Any(Function(F) F.Ordem_Funcionario = G.Ordem_Funcionario))
                Conjunto.Remove(Gravado)
            Next
            For Each Funcionario In _Funcionarios.Where(Function(F) Not Gravados.Any(Function(G) G.Ordem_Funcionario = F.Ordem_Funcionario))
                Conjunto.Add(New Contas_Bancarias_Funcionarios With {.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria, .Ordem_Funcionario = Funcionario.Ordem_Funcionario})
            Next
            Contexto.SaveChanges()
        End Using
        Carregar(Ordem_Conta_Bancaria)
    End Sub

End Class
