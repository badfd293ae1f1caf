Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The career history of an employee (table Funcionarios_Historico): Linha is the entry being
''' written by the history screen, Lista the entries of the employee as the history tab lists them
''' (View_Funcionarios_Historico). Remove_Linha takes entries out of the list; Gravar_Lista deletes them.
''' </summary>
Public Class Classe_Funcionarios_Historico
    Inherits S9Classe_Dados(Of Funcionarios_Historico)

    Private ReadOnly _Removidas As New List(Of Integer)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of View_Funcionarios_Historico)()
    End Sub

    ''' <summary>The employee whose entries are listed.</summary>
    Public ReadOnly Property Ordem_Funcionario As Integer

    ''' <summary>Starts a new entry of the employee, dated today.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Funcionario As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Funcionario
        Linha.Data = Date.Today
    End Sub

    ''' <summary>Writes the entry: it needs the employee, a date and a position.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha.Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Grave o funcionário antes de incluir históricos.")
        If Not Linha.Data.HasValue Then Throw New Campo_Obrigatorio_Branco("Data")
        If String.IsNullOrWhiteSpace(Linha.Cargo) Then Throw New Campo_Obrigatorio_Branco("Cargo")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Lists the entries of the employee, the latest first (Atualizar: read again).</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer, Atualizar As Boolean)
        _Ordem_Funcionario = Ordem_Funcionario
        _Removidas.Clear()
        Dim Itens As New List(Of View_Funcionarios_Historico)
        If Ordem_Funcionario <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                For Each H In Contexto.Set(Of Funcionarios_Historico)().Where(Function(F) F.Ordem_Funcionario = Ordem_Funcionario).OrderByDescending(Function(F) F.Data).ThenByDescending(Function(F) F.Ordem).ToList()
                    Itens.Add(New View_Funcionarios_Historico With {.Ordem = H.Ordem, .Cargo = H.Cargo, .Descricao = H.Descricao, .Salario = H.Salario.ToString("N2")})
                Next
            End Using
        End If
        ' Searched as a query so the screens hear Pesquisa_Concluida.
        Executa_Pesquisa(Itens.AsQueryable(), 1)
    End Sub

    ''' <summary>Takes the entry of key Ordem out of the list; Gravar_Lista deletes it.</summary>
    Public Sub Remove_Linha(Ordem As Integer)
        Dim Item = Lista.Cast(Of View_Funcionarios_Historico)().FirstOrDefault(Function(H) H.Ordem = Ordem)
        If Item Is Nothing Then Throw New InvalidOperationException("Histórico não encontrado.")
        Lista.Remove(Item)
        _Removidas.Add(Ordem)
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Deletes the entries taken out of the list.</summary>
    Public Overrides Sub Gravar_Lista()
        If _Removidas.Count > 0 Then
            Dim Ordens = _Removidas.ToList()
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Dim Tabela = Contexto.Set(Of Funcionarios_Historico)()
                Tabela.RemoveRange(Tabela.Where(Function(H) Ordens.Contains(H.Ordem)).ToList())
                Contexto.SaveChanges()
            End Using
            _Removidas.Clear()
        End If
        MyBase.Gravar_Lista()
    End Sub

End Class
