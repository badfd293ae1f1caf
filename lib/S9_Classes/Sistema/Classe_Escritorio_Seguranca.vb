Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Who may see an office record (a note, a to-do, an agenda contact, an appointment, a document): the employees
''' (rows Tipo_Funcionario) and the groups of employees (rows Tipo_Grupo) of the record Ordem_Pai, as the
''' permissions panel (UC_Permissoes) lists, adds and removes them. A new record keeps its lists in memory until it
''' is saved; then the screen sets Ordem_Pai and calls Atualizar_Funcionarios / Atualiza_Grupos, which write them.
''' </summary>
Public Class Classe_Escritorio_Seguranca(Of Tipo_Grupo As {Class, New, ITipoDetalhe_Grupo}, Tipo_Funcionario As {Class, New, ITipoDetalhe_Funcionario})
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>The record whose permissions these are (0: not saved yet).</summary>
    Public Property Ordem_Pai As Integer

    Public Property Lista_Seguranca_Funcionarios As ObservableCollection(Of Tipo_Funcionario) = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Tipo_Funcionario)
    Public Property Lista_Seguranca_Grupos As ObservableCollection(Of Tipo_Grupo) = New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of Tipo_Grupo)

    ''' <summary>The employees last chosen on the add screen (it opens with them marked).</summary>
    Public Property Lista_Funcionarios_Adicionados As New ObservableCollection(Of FuncionariosBase)
    ''' <summary>The groups last chosen on the add screen.</summary>
    Public Property Lista_Grupos_Adicionados As New ObservableCollection(Of Grupos_Funcionarios_Detalhe)

    ''' <summary>Whether the panel shows the optional check box of each row, and its tooltip.</summary>
    Public Property Exibe_CheckBox_Opcional As Boolean
    Public Property Texto_ToolTip_Opcional As String

    Private _Contexto_Seguranca_Funcionarios As S9DbContext
    Private _Contexto_Seguranca_Grupos As S9DbContext

    ''' <summary>The contexts the rows are read and written with (opened when first used).</summary>
    Public ReadOnly Property Contexto_Seguranca_Funcionarios As S9DbContext
        Get
            If _Contexto_Seguranca_Funcionarios Is Nothing Then _Contexto_Seguranca_Funcionarios = Novo_Contexto()
            Return _Contexto_Seguranca_Funcionarios
        End Get
    End Property

    Public ReadOnly Property Contexto_Seguranca_Grupos As S9DbContext
        Get
            If _Contexto_Seguranca_Grupos Is Nothing Then _Contexto_Seguranca_Grupos = Novo_Contexto()
            Return _Contexto_Seguranca_Grupos
        End Get
    End Property

    Private Shared Function Novo_Contexto() As S9DbContext
        Return S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
    End Function

    ''' <summary>Some employee other than the record's owner can be removed.</summary>
    Public ReadOnly Property Habilita_Remover_Funcionarios As Boolean
        Get
            Return Lista_Seguranca_Funcionarios.Any(Function(F) Not F.Dono)
        End Get
    End Property

    Public ReadOnly Property Habilita_Remover_Grupos As Boolean
        Get
            Return Lista_Seguranca_Grupos.Count > 0
        End Get
    End Property

    Public Sub Envia_Propriedade_Alterada(Nome As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome))
    End Sub

    ''' <summary>Opens new contexts (a record is being read again: what the old ones tracked is dropped).</summary>
    Public Sub Inicializa_Contexto_Seguranca()
        _Contexto_Seguranca_Funcionarios = Novo_Contexto()
        _Contexto_Seguranca_Grupos = Novo_Contexto()
    End Sub

    ''' <summary>Empties both lists (a new record).</summary>
    Public Sub Limpa_Listas_Seguranca()
        Lista_Seguranca_Funcionarios.Clear()
        Lista_Seguranca_Grupos.Clear()
        Lista_Funcionarios_Adicionados.Clear()
        Lista_Grupos_Adicionados.Clear()
        Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
        Envia_Propriedade_Alterada("Habilita_Remover_Grupos")
    End Sub

    ''' <summary>Adds the employee to the list (Dono: the one who creates the record).</summary>
    Public Sub Adiciona_Funcionario(Ordem_Funcionario As Integer, Dono As Boolean)
        If Lista_Seguranca_Funcionarios.Any(Function(F) F.Ordem_Funcionario = Ordem_Funcionario) Then Exit Sub
        Dim Funcionario = Contexto_Seguranca_Funcionarios.Set(Of Funcionarios)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Ordem_Funcionario)
        Dim Linha As New Tipo_Funcionario With {.Ordem_Pai = Ordem_Pai, .Ordem_Funcionario = Ordem_Funcionario, .Dono = Dono,
                                                 .Data_Alteracao = Date.Now, .Ordem_Funcionario_Alteracao = Ordem_Usuario_Atual()}
        If Funcionario IsNot Nothing Then
            Linha.Apelido = Funcionario.Apelido
            Linha.Cargo = Funcionario.Cargo
            Lista_Funcionarios_Adicionados.Add(Funcionario)
        End If
        Lista_Seguranca_Funcionarios.Add(Linha)
        Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
    End Sub

    ''' <summary>Reads the employees and groups of the record Ordem into the lists.</summary>
    Public Sub Forcar_Carregamento(Ordem As Integer)
        Ordem_Pai = Ordem
        Carregar_Funcionarios()
        Carregar_Grupos()
    End Sub

    ''' <summary>Reads the employees of the record Ordem_Pai into the list.</summary>
    Public Sub Carregar_Funcionarios()
        Lista_Seguranca_Funcionarios.Clear()
        For Each Linha In Contexto_Seguranca_Funcionarios.Set(Of Tipo_Funcionario)().AsNoTracking().Where(Do_Pai(Of Tipo_Funcionario)()).ToList()
            Lista_Seguranca_Funcionarios.Add(Linha)
        Next
        Dim Ordens = Lista_Seguranca_Funcionarios.Select(Function(F) F.Ordem_Funcionario).ToList()
        Lista_Funcionarios_Adicionados = New ObservableCollection(Of FuncionariosBase)(
            Contexto_Seguranca_Funcionarios.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).ToList())
        Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
    End Sub

    ''' <summary>Reads the groups of the record Ordem_Pai into the list.</summary>
    Public Sub Carregar_Grupos()
        Lista_Seguranca_Grupos.Clear()
        For Each Linha In Contexto_Seguranca_Grupos.Set(Of Tipo_Grupo)().AsNoTracking().Where(Do_Pai(Of Tipo_Grupo)()).ToList()
            Lista_Seguranca_Grupos.Add(Linha)
        Next
        Dim Ordens = Lista_Seguranca_Grupos.Select(Function(G) G.Ordem_Grupo).ToList()
        Lista_Grupos_Adicionados = New ObservableCollection(Of Grupos_Funcionarios_Detalhe)(
            Contexto_Seguranca_Grupos.Set(Of Grupos_Funcionarios)().AsNoTracking().Where(Function(G) Ordens.Contains(G.Ordem)).ToList())
        Envia_Propriedade_Alterada("Habilita_Remover_Grupos")
    End Sub

    ''' <summary>Writes the employee list of the saved record Ordem_Pai: rows left out are deleted, new ones added.</summary>
    Public Sub Atualizar_Funcionarios()
        If Ordem_Pai = 0 Then Exit Sub
        Gravar(Lista_Seguranca_Funcionarios.ToList(), Contexto_Seguranca_Funcionarios)
        Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
    End Sub

    ''' <summary>Writes the group list of the saved record Ordem_Pai.</summary>
    Public Sub Atualiza_Grupos()
        If Ordem_Pai = 0 Then Exit Sub
        Gravar(Lista_Seguranca_Grupos.ToList(), Contexto_Seguranca_Grupos)
        Envia_Propriedade_Alterada("Habilita_Remover_Grupos")
    End Sub

    ''' <summary>Removes the employees from the list (the record's owner stays) and, for a saved record, from the table.</summary>
    Public Sub Remove_Funcionario(Remover As IEnumerable(Of Tipo_Funcionario))
        For Each Linha In Remover.Where(Function(F) Not F.Dono).ToList()
            Lista_Seguranca_Funcionarios.Remove(Linha)
            Dim Adicionado = Lista_Funcionarios_Adicionados.FirstOrDefault(Function(F) F.Ordem = Linha.Ordem_Funcionario)
            If Adicionado IsNot Nothing Then Lista_Funcionarios_Adicionados.Remove(Adicionado)
        Next
        Atualizar_Funcionarios()
        Envia_Propriedade_Alterada("Habilita_Remover_Funcionarios")
    End Sub

    ''' <summary>Removes the groups from the list and, for a saved record, from the table.</summary>
    Public Sub Remove_Grupos(Remover As IEnumerable(Of Tipo_Grupo))
        For Each Linha In Remover.ToList()
            Lista_Seguranca_Grupos.Remove(Linha)
            Dim Adicionado = Lista_Grupos_Adicionados.FirstOrDefault(Function(G) G.Ordem = Linha.Ordem_Grupo)
            If Adicionado IsNot Nothing Then Lista_Grupos_Adicionados.Remove(Adicionado)
        Next
        Atualiza_Grupos()
        Envia_Propriedade_Alterada("Habilita_Remover_Grupos")
    End Sub

    ''' <summary>Makes the table's rows of Ordem_Pai be those of the list.</summary>
    Private Sub Gravar(Of T As Class)(Lista As List(Of T), Contexto As S9DbContext)
        Dim Tabela = Contexto.Set(Of T)()
        Dim Gravados = Tabela.Where(Do_Pai(Of T)()).ToList()
        For Each Linha In Lista
            CObj(Linha).Ordem_Pai = Ordem_Pai
        Next
        Dim Ordens_Lista = Lista.Select(Function(L) CInt(CObj(L).Ordem)).Where(Function(O) O <> 0).ToList()
        For Each Gravado In Gravados
            If Not Ordens_Lista.Contains(CInt(CObj(Gravado).Ordem)) Then Tabela.Remove(Gravado)
        Next
        For Each Linha In Lista
            Dim Ordem As Integer = CObj(Linha).Ordem
            If Ordem = 0 Then
                Tabela.Add(Linha)
            ElseIf Not Gravados.Contains(Linha) Then
                Dim Gravado = Gravados.FirstOrDefault(Function(G) CInt(CObj(G).Ordem) = Ordem)
                If Gravado IsNot Nothing Then Contexto.Entry(Gravado).CurrentValues.SetValues(Linha)
            End If
        Next
        Contexto.SaveChanges()
    End Sub

    ''' <summary>The rows of the record Ordem_Pai (built by name: the row types are only known as type parameters).</summary>
    Private Function Do_Pai(Of T)() As Expression(Of Func(Of T, Boolean))
        Dim Linha = Expression.Parameter(GetType(T), "Linha")
        Return Expression.Lambda(Of Func(Of T, Boolean))(Expression.Equal(Expression.Property(Linha, "Ordem_Pai"), Expression.Property(Expression.Constant(Me), "Ordem_Pai")), Linha)
    End Function

End Class
