Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The groupings of calendars (table Compromissos_Agrupamento): an employee names a set of employees whose
''' appointments the calendar then shows together. Controlador_Funcionarios_Agrupamento lists the members.
''' </summary>
Public Class Classe_Compromissos_Agrupamento
    Inherits S9Classe_Dados(Of Compromissos_Agrupamento)

    ''' <summary>Starts on a new grouping (Adicionar opens the screen on it; Acha1_Agrupamento reads one to edit).</summary>
    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The members of the grouping being edited.</summary>
    Public ReadOnly Property Controlador_Funcionarios_Agrupamento As New S9Classe_Dados(Of Compromissos_Agrupamento_Funcionarios)(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)

    ''' <summary>The active employees, by nickname, that the screen offers to add to the grouping.</summary>
    Public ReadOnly Property Lista_Funcionarios As List(Of Funcionarios)
        Get
            Return Contexto_Lista.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Not F.Inativo).OrderBy(Function(F) F.Apelido).ToList()
        End Get
    End Property

    ''' <summary>A new grouping of the user, without members.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
        Controlador_Funcionarios_Agrupamento.Inicia_Lista_Nao_Editavel(New List(Of Compromissos_Agrupamento_Funcionarios))
    End Sub

    ''' <summary>Reads the grouping and its members.</summary>
    Public Function Acha1_Agrupamento(Ordem As Integer) As Boolean
        If Not Acha1(Ordem) Then Return False
        Controlador_Funcionarios_Agrupamento.Executa_Pesquisa(Controlador_Funcionarios_Agrupamento.Contexto_Lista.Set(Of Compromissos_Agrupamento_Funcionarios)().
            Where(Function(F) F.Ordem_Agrupamento = Ordem).OrderBy(Function(F) F.Apelido), 1, Atualizar:=True, Sem_Rastreamento:=True)
        Return True
    End Function

    ''' <summary>Adds the employees chosen (not yet members) to the grouping.</summary>
    Public Sub Adicionar_Funcionarios_Lista(Itens As IList)
        Dim Lista = Membros()
        For Each Funcionario In Itens.OfType(Of FuncionariosBase)().ToList()
            If Not Lista.OfType(Of Compromissos_Agrupamento_Funcionarios)().Any(Function(M) M.Ordem_Funcionario = Funcionario.Ordem) Then
                Lista.Add(New Compromissos_Agrupamento_Funcionarios With {.Ordem_Funcionario = Funcionario.Ordem, .Apelido = Funcionario.Apelido})
            End If
        Next
    End Sub

    ''' <summary>Removes the members chosen from the grouping.</summary>
    Public Sub Remover_Funcionarios_Lista(Itens As IList)
        Dim Lista = Membros()
        For Each Membro In Itens.OfType(Of Compromissos_Agrupamento_Funcionarios)().ToList()
            Lista.Remove(Membro)
        Next
    End Sub

    Private Function Membros() As IList
        If Controlador_Funcionarios_Agrupamento.Lista Is Nothing Then
            Controlador_Funcionarios_Agrupamento.Inicia_Lista_Nao_Editavel(New List(Of Compromissos_Agrupamento_Funcionarios))
        End If
        Return Controlador_Funcionarios_Agrupamento.Lista
    End Function

    ''' <summary>Saves the grouping (name and at least one member required) with its members.</summary>
    Public Sub Gravar_Agrupamento()
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        Dim Lista = Membros().OfType(Of Compromissos_Agrupamento_Funcionarios)().ToList()
        If Lista.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionários", "Adicione ao menos um funcionário ao agrupamento.")
        MyBase.Gravar_Linha()
        Dim Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Tabela = Contexto.Set(Of Compromissos_Agrupamento_Funcionarios)()
            Tabela.RemoveRange(Tabela.Where(Function(F) F.Ordem_Agrupamento = Ordem).ToList())
            For Each Membro In Lista
                Tabela.Add(New Compromissos_Agrupamento_Funcionarios With {.Ordem_Agrupamento = Ordem, .Ordem_Funcionario = Membro.Ordem_Funcionario, .Apelido = Membro.Apelido})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
