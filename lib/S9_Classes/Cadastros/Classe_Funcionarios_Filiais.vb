Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The branches an employee may log into (Permitido) or may not (not Permitido), kept in table
''' Funcionarios_Filiais and listed as rows T (View_Funcionarios_Filiais_Permitido or _Restrito:
''' Ordem, Codigo and Nome of the branch). Adiciona_Filial and Remove_Filial change the list;
''' Gravar writes it for the employee.
''' </summary>
Public Class Classe_Funcionarios_Filiais(Of T As {Class, New})
    Inherits S9Classe_Dados(Of T)

    Private ReadOnly _Permitido As Boolean
    Private _Ordem_Lida As Integer

    Public Sub New(Permitido As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Permitido = Permitido
        Inicia_Lista_Nao_Editavel(Of T)()
    End Sub

    ''' <summary>Lists the branches of the employee (Atualizar: the list is read again even if already read).</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer, Atualizar As Boolean)
        Dim Itens As New List(Of T)
        _Ordem_Lida = Ordem_Funcionario
        If Ordem_Funcionario <> 0 Then
            Dim Permitido = _Permitido
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Filiais_Lidas = (From R In Contexto.Set(Of Funcionarios_Filiais)()
                                     Join F In Contexto.Set(Of Filiais)() On F.Ordem Equals R.Ordem_Filial
                                     Where R.Ordem_Funcionario = Ordem_Funcionario AndAlso R.Permitido = Permitido
                                     Order By F.Codigo
                                     Select New With {F.Ordem, F.Codigo, F.Nome}).ToList()
                For Each Filial In Filiais_Lidas
                    Itens.Add(Nova_Linha_Filial(Filial.Ordem, Filial.Codigo, Filial.Nome))
                Next
            End Using
        End If
        Inicia_Lista_Nao_Editavel(Itens)
    End Sub

    Private Shared Function Nova_Linha_Filial(Ordem As Integer, Codigo As String, Nome As String) As T
        Dim Item As Object = New T
        Item.Ordem = Ordem
        Item.Codigo = Codigo
        Item.Nome = Nome
        Return DirectCast(Item, T)
    End Function

    ''' <summary>Adds the branch to the list; the message tells why it was not ("" when added).</summary>
    Public Function Adiciona_Filial(Codigo As String, Nome As String, Ordem_Filial As Integer, Ordem_Funcionario As Integer) As String
        If Ordem_Funcionario = 0 Then Return "Grave o funcionário antes de incluir filiais."
        If Lista.Cast(Of Object)().Any(Function(F) CInt(F.Ordem) = Ordem_Filial) Then Return "A filial " & Codigo & " - " & Nome & " já está na lista."
        Lista.Add(Nova_Linha_Filial(Ordem_Filial, Codigo, Nome))
        Return ""
    End Function

    ''' <summary>Takes the branch of code Codigo out of the list; the message tells why not ("" when taken).</summary>
    Public Function Remove_Filial(Codigo As String) As String
        Dim Item = Lista.Cast(Of Object)().FirstOrDefault(Function(F) CStr(F.Codigo) = Codigo)
        If Item Is Nothing Then Return "A filial " & Codigo & " não está na lista."
        Lista.Remove(Item)
        Return ""
    End Function

    ''' <summary>Writes the list as the branches of the employee (only when it is his list that was read).</summary>
    Public Sub Gravar(Ordem_Funcionario As Integer)
        If Ordem_Funcionario = 0 OrElse Ordem_Funcionario <> _Ordem_Lida Then Exit Sub
        Dim Ordens = Lista.Cast(Of Object)().Select(Function(F) CInt(F.Ordem)).Distinct().ToList()
        Dim Permitido = _Permitido
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Funcionarios_Filiais)()
            Dim Gravadas = Tabela.Where(Function(R) R.Ordem_Funcionario = Ordem_Funcionario AndAlso R.Permitido = Permitido).ToList()
            Tabela.RemoveRange(Gravadas.Where(Function(R) Not Ordens.Contains(R.Ordem_Filial)))
            For Each Ordem In Ordens.Where(Function(O) Not Gravadas.Any(Function(R) R.Ordem_Filial = O))
                Tabela.Add(New Funcionarios_Filiais With {.Ordem_Funcionario = Ordem_Funcionario, .Ordem_Filial = Ordem, .Permitido = Permitido})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
