Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The screen that adds the employees of groups to a list (the recipients of a message ...): Grupos holds the groups
''' found by Pesquisar_Grupo, Lista_Funcionarios the employees chosen (the caller's list); Incluir_Lista adds the
''' members of groups (within the employee search's filters: active, inactive or all) not chosen yet and raises
''' Incluir_Lista_Concluido; Remover_Lista takes employees out.
''' </summary>
Public Class Classe_Adicionar_Grupos_Funcionarios
    Inherits BindableBase

    Private ReadOnly _Contexto_Tela As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current

    Public Sub New(Lista_Funcionarios As ObservableCollection(Of FuncionariosBase))
        _Lista_Funcionarios = If(Lista_Funcionarios, New ObservableCollection(Of FuncionariosBase))
    End Sub

    Public Event Incluir_Lista_Concluido()

    ''' <summary>The filters of the employees added (kept per user for this screen).</summary>
    Public ReadOnly Property Controlador_Filtro As New Classe_Configuracoes_Filtros_Funcionarios("Adicionar_Grupos_Funcionarios")

    ''' <summary>The groups found.</summary>
    Public ReadOnly Property Grupos As New ObservableCollection(Of Grupos_FuncionariosBase)

    Private ReadOnly _Lista_Funcionarios As ObservableCollection(Of FuncionariosBase)

    ''' <summary>The employees chosen.</summary>
    Public ReadOnly Property Lista_Funcionarios As ObservableCollection(Of FuncionariosBase)
        Get
            Return _Lista_Funcionarios
        End Get
    End Property

    ''' <summary>Lists the groups whose name or code holds Texto.</summary>
    Public Sub Pesquisar_Grupo(Texto As String)
        Dim Busca = If(Texto, "").Trim()
        Dim Encontrados As List(Of Grupos_Funcionarios)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Contexto.Set(Of Grupos_Funcionarios)().AsNoTracking()
            If Busca <> "" Then Consulta = Consulta.Where(Function(G) G.Nome.Contains(Busca) OrElse G.Codigo = Busca)
            Encontrados = Consulta.OrderBy(Function(G) G.Nome).ToList()
        End Using
        Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub()
                                                           Grupos.Clear()
                                                           For Each Grupo In Encontrados
                                                               Grupos.Add(Grupo)
                                                           Next
                                                       End Sub)
    End Sub

    ''' <summary>Adds the members of the groups (within the filters) that are not chosen yet, then raises Incluir_Lista_Concluido.</summary>
    Public Sub Incluir_Lista(Grupos_Escolhidos As IEnumerable(Of Grupos_FuncionariosBase))
        Dim Ordens_Grupos = Grupos_Escolhidos.Select(Function(G) G.Ordem).ToList()
        Dim Membros As List(Of Funcionarios)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Ordens = Contexto.Set(Of Funcionarios_Grupos)().Where(Function(M) Ordens_Grupos.Contains(M.Ordem_Grupo)).Select(Function(M) M.Ordem_Funcionario)
            Membros = Classe_Funcionarios.Filtrar(Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)), Contexto.Set(Of Funcionarios_Filiais)(), "", Controlador_Filtro).ToList()
        End Using
        Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub()
                                                           For Each Membro In Membros
                                                               If Not Lista_Funcionarios.Any(Function(F) F.Ordem = Membro.Ordem) Then Lista_Funcionarios.Add(Membro)
                                                           Next
                                                       End Sub)
        RaiseEvent Incluir_Lista_Concluido()
    End Sub

    ''' <summary>Takes the employees of Itens (all of them when none is given) out of the chosen list.</summary>
    Public Sub Remover_Lista(Optional Itens As IEnumerable(Of FuncionariosBase) = Nothing)
        Dim Remover = If(Itens Is Nothing, Lista_Funcionarios.ToList(), Itens.ToList())
        Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub()
                                                           For Each Funcionario In Remover
                                                               Lista_Funcionarios.Remove(Funcionario)
                                                           Next
                                                       End Sub)
    End Sub

End Class
