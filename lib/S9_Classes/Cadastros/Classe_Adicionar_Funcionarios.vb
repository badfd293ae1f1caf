Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The screen that adds employees to a list (who may see an office record, the recipients of a message ...):
''' Funcionarios holds the employees found by Pesquisar_Funcionarios (within the employee search's filters) that are
''' not chosen yet, Lista_Funcionarios_Adicionados the chosen ones; Incluir_Lista and Remover_Lista move them.
''' </summary>
Public Class Classe_Adicionar_Funcionarios
    Inherits BindableBase

    Private _Nome_Guuid As String = ""

    ''' <summary>Funcionarios_Selecionados: the employees chosen before (they start in the chosen list).</summary>
    Public Sub New(Funcionarios_Selecionados As IEnumerable(Of FuncionariosBase))
        If Funcionarios_Selecionados IsNot Nothing Then
            For Each Funcionario In Funcionarios_Selecionados
                Lista_Funcionarios_Adicionados.Add(Funcionario)
            Next
        End If
    End Sub

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Funcionarios

    ''' <summary>The filters of the employee search (kept per user for this screen; read on first use).</summary>
    Public ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Funcionarios
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios("Adicionar_Funcionarios")
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>The employees found that are not chosen.</summary>
    Public ReadOnly Property Funcionarios As New ObservableCollection(Of FuncionariosBase)

    ''' <summary>The employees chosen.</summary>
    Public ReadOnly Property Lista_Funcionarios_Adicionados As New ObservableCollection(Of FuncionariosBase)

    ''' <summary>The name the chosen list is kept under by the screen that asked for it ("": none, the list is only handed back).</summary>
    Public Property Nome_Guuid As String
        Get
            Return _Nome_Guuid
        End Get
        Set(value As String)
            SetProperty(_Nome_Guuid, If(value, ""))
        End Set
    End Property

    ''' <summary>Lists the employees whose name, nickname or code holds Texto, within the filters, leaving out the chosen ones.</summary>
    Public Function Pesquisar_Funcionarios(Texto As String) As ObservableCollection(Of FuncionariosBase)
        Dim Escolhidos = Lista_Funcionarios_Adicionados.Select(Function(F) F.Ordem).ToList()
        Dim Encontrados As List(Of S9_Classe_Dados.Funcionarios)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Encontrados = Classe_Funcionarios.Filtrar(Contexto.Set(Of S9_Classe_Dados.Funcionarios)().AsNoTracking(), Contexto.Set(Of Funcionarios_Filiais)(), Texto, Controlador_Filtro).
                Where(Function(F) Not Escolhidos.Contains(F.Ordem)).ToList()
        End Using
        Substituir(Funcionarios, Encontrados)
        Return Funcionarios
    End Function

    ''' <summary>Chooses the employees (those not chosen yet).</summary>
    Public Sub Incluir_Lista(Itens As IEnumerable(Of FuncionariosBase))
        For Each Funcionario In Itens.ToList()
            If Not Lista_Funcionarios_Adicionados.Any(Function(F) F.Ordem = Funcionario.Ordem) Then Executar_Na_Tela(Sub() Lista_Funcionarios_Adicionados.Add(Funcionario))
            Dim Encontrado = Funcionarios.FirstOrDefault(Function(F) F.Ordem = Funcionario.Ordem)
            If Encontrado IsNot Nothing Then Executar_Na_Tela(Sub() Funcionarios.Remove(Encontrado))
        Next
    End Sub

    ''' <summary>Takes out of the chosen list all the employees (Todos) or those of Itens; they return to the found list.</summary>
    Public Sub Remover_Lista(Todos As Boolean, Itens As IEnumerable)
        Dim Remover = If(Todos OrElse Itens Is Nothing, Lista_Funcionarios_Adicionados.ToList(), Itens.Cast(Of FuncionariosBase)().ToList())
        For Each Funcionario In Remover
            Executar_Na_Tela(Sub() Lista_Funcionarios_Adicionados.Remove(Funcionario))
            If Not Funcionarios.Any(Function(F) F.Ordem = Funcionario.Ordem) Then Executar_Na_Tela(Sub() Funcionarios.Add(Funcionario))
        Next
    End Sub

    ''' <summary>Takes out of the chosen list the employees of Itens, or all of them (Todos).</summary>
    Public Sub Remover_Lista(Itens As IEnumerable, Todos As Boolean)
        Remover_Lista(Todos, Itens)
    End Sub

    Private Sub Substituir(Lista As ObservableCollection(Of FuncionariosBase), Itens As IEnumerable(Of FuncionariosBase))
        Executar_Na_Tela(Sub()
                             Lista.Clear()
                             For Each Item In Itens
                                 Lista.Add(Item)
                             Next
                         End Sub)
    End Sub

    ''' <summary>
    ''' The lists are bound to the screen that made the controller: they change on its thread (Contexto, captured when
    ''' the controller was made), while the searches run on a worker.
    ''' </summary>
    Friend Shared Sub Executar_Na_Tela(Contexto As Threading.SynchronizationContext, Acao As Action)
        If Contexto Is Nothing OrElse Threading.SynchronizationContext.Current Is Contexto Then
            Acao()
        Else
            Contexto.Send(Sub(Estado) Acao(), Nothing)
        End If
    End Sub

    Private ReadOnly _Contexto_Tela As Threading.SynchronizationContext = Threading.SynchronizationContext.Current

    Private Sub Executar_Na_Tela(Acao As Action)
        Executar_Na_Tela(_Contexto_Tela, Acao)
    End Sub

End Class
