Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The contacts agenda (table Agenda): each employee sees the entries he wrote and those whose permissions
''' list him (View_Agenda_Funcionarios); the search finds them by name. Controlador_Contatos holds the people to talk
''' to of the entry, Lista_Grupos the groups the entries are filed in.
''' </summary>
Public Class Classe_Agenda
    Inherits S9Classe_Dados(Of Agenda)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto As String = ""

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Areas.Valor_SalvarChanged, Sub()
                                                          If Linha IsNot Nothing Then Linha.Ordem_Area = CInt(Val(If(Detalhe_Areas.Valor_Salvar, 0)))
                                                      End Sub
    End Sub

    ''' <summary>The area of the entry.</summary>
    Public ReadOnly Property Detalhe_Areas As New Detalhes_Sub_Tabela(Of Agenda_Areas, Agenda)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Private _Controlador_Filtro_Agenda As Classe_Agenda_Filtros
    ''' <summary>The search filter (the area), kept per user.</summary>
    Public ReadOnly Property Controlador_Filtro_Agenda As Classe_Agenda_Filtros
        Get
            If _Controlador_Filtro_Agenda Is Nothing Then _Controlador_Filtro_Agenda = New Classe_Agenda_Filtros
            Return _Controlador_Filtro_Agenda
        End Get
    End Property

    ''' <summary>The people to talk to of the entry.</summary>
    Public ReadOnly Property Controlador_Contatos As New Classe_Agenda_Contatos

    ''' <summary>The groups the entries are filed in (for the group choice).</summary>
    Public ReadOnly Property Lista_Grupos As New ObservableCollection(Of String)

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Visiveis(Contexto_Pesquisa)
        If _Texto <> "" Then Consulta = Consulta.Where(Function(A) A.Nome.Contains(_Texto))
        Dim Area = Controlador_Filtro_Agenda.Ordem_Area
        If Area <> 0 Then Consulta = Consulta.Where(Function(A) A.Ordem_Area = Area)
        Return Consulta.OrderBy(Function(A) A.Nome)
    End Function

    ''' <summary>The entries the user sees: their own and those whose permissions name them.</summary>
    Private Shared Function Visiveis(Contexto As S9DbContext) As IQueryable(Of Agenda)
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Permitidos = Contexto.Set(Of View_Agenda_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Return Contexto.Set(Of Agenda)().Where(Function(A) A.Ordem_Funcionario = Usuario OrElse Permitidos.Contains(A.Ordem))
    End Function

    ''' <summary>Reads the entry, its area and its people to talk to.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Ordem, Incluir, Novo_Contexto)
        If Achou Then
            Detalhe_Areas.Valor_Salvar = If(Linha.Ordem_Area = 0, Nothing, CObj(Linha.Ordem_Area))
            Controlador_Contatos.Pesquisar(Linha.Ordem)
        End If
        Return Achou
    End Function

    ''' <summary>Reads the entry of that Ordem (the agenda has no code of its own); Volta_Primeira_Aba is the screen's concern.</summary>
    Public Overloads Function Acha1(Valor_Localizar As Object, Volta_Primeira_Aba As Boolean, Usar_Ordem As Boolean) As Boolean
        If Valor_Localizar Is Nothing OrElse Not IsNumeric(Valor_Localizar) Then Return False
        Return Acha1(CLng(Valor_Localizar))
    End Function

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Detalhe_Areas.Valor_Salvar = Nothing
        Controlador_Contatos.Inicia_Lista_Nao_Editavel(New List(Of Agenda_Contatos))
    End Sub

    ''' <summary>Saves the entry; a new one is the user's, dated now. The name is required.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If Linha.Ordem = 0 Then
            Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
            Linha.Data_Cadastro = Date.Now
        End If
        MyBase.Gravar_Linha()
        If Not String.IsNullOrWhiteSpace(Linha.Grupo) AndAlso Not Lista_Grupos.Contains(Linha.Grupo) Then Lista_Grupos.Add(Linha.Grupo)
    End Sub

    ''' <summary>Deletes the entry with its people to talk to and its permissions.</summary>
    Public Sub Apagar()
        Dim Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Contexto.Set(Of Agenda_Contatos)().RemoveRange(Contexto.Set(Of Agenda_Contatos)().Where(Function(C) C.Ordem_Agenda = Ordem).ToList())
            Contexto.SaveChanges()
        End Using
        Apagar_Linha()
        Dim Permissoes As New Classe_Escritorio_Seguranca(Of View_Agenda_Grupos, View_Agenda_Funcionarios) With {.Ordem_Pai = Ordem}
        Permissoes.Atualizar_Funcionarios()
        Permissoes.Atualiza_Grupos()
    End Sub

    ''' <summary>The name of another entry of the user with the same name ("" when none).</summary>
    Public Function Verifica_Nome_Repitido(Nome As String) As String
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Texto = If(Nome, "").Trim()
        If Texto = "" Then Return ""
        Return If(Contexto_Linha.Set(Of Agenda)().Where(Function(A) A.Nome = Texto AndAlso A.Ordem <> Atual AndAlso A.Ordem_Funcionario = Usuario).
                  Select(Function(A) A.Nome).FirstOrDefault(), "")
    End Function

    ''' <summary>The entries the user sees (as the search) born in the month (1 to 12), by day and name: the birthdays panel's rows.</summary>
    Public Function Aniversariantes_Mes(Mes As Integer) As List(Of View_Agenda_Agenda_Contatos)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Lidos = Visiveis(Contexto).AsNoTracking().
                Where(Function(A) A.Nascimento.HasValue AndAlso A.Nascimento.Value.Month = Mes).
                Select(Function(A) New With {A.Ordem, A.Nome, A.Nascimento, A.Telefone}).ToList()
            Return Lidos.OrderBy(Function(A) A.Nascimento.Value.Day).ThenBy(Function(A) A.Nome).
                Select(Function(A) New View_Agenda_Agenda_Contatos With {.Ordem = A.Ordem, .Nome = A.Nome, .Nascimento = A.Nascimento, .Telefone = A.Telefone}).ToList()
        End Using
    End Function

    ''' <summary>Reads the groups the entries are filed in.</summary>
    Public Sub Remonta_Lista_Grupos()
        Lista_Grupos.Clear()
        For Each Grupo In Contexto_Linha.Set(Of Agenda)().Where(Function(A) A.Grupo IsNot Nothing AndAlso A.Grupo <> "").Select(Function(A) A.Grupo).Distinct().OrderBy(Function(G) G).ToList()
            Lista_Grupos.Add(Grupo)
        Next
    End Sub

    ''' <summary>A new group: offered in the list and given to the entry.</summary>
    Public Sub Adiciona_Item_Lista_Grupos(Grupo As String)
        Dim Nome = If(Grupo, "").Trim()
        If Nome = "" Then Exit Sub
        If Not Lista_Grupos.Contains(Nome) Then Lista_Grupos.Add(Nome)
        If Linha IsNot Nothing Then Linha.Grupo = Nome
    End Sub

    ''' <summary>Reads the employees who may see the entry into the permissions panel.</summary>
    Public Sub Acha_Seguranca_Funcionario(Seguranca As Classe_Escritorio_Seguranca(Of View_Agenda_Grupos, View_Agenda_Funcionarios))
        Seguranca.Ordem_Pai = Linha.Ordem
        Seguranca.Carregar_Funcionarios()
    End Sub

    Public Sub Acha_Seguranca_Grupo(Seguranca As Classe_Escritorio_Seguranca(Of View_Agenda_Grupos, View_Agenda_Funcionarios))
        Seguranca.Ordem_Pai = Linha.Ordem
        Seguranca.Carregar_Grupos()
    End Sub

End Class
