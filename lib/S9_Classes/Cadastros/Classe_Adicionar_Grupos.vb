Imports System.Collections.ObjectModel
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The screen that adds groups of employees to a list (who may see an office record): Grupos holds the groups found
''' by Pesquisar_Grupos that are not chosen yet, Grupos_Adicionados (Lista_Grupos_Adicionados) the chosen ones;
''' Incluir_Lista and Remover_Lista move them; Gravar confirms the choice against the groups stored.
''' </summary>
Public Class Classe_Adicionar_Grupos
    Inherits BindableBase

    Private ReadOnly _Contexto_Tela As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current

    Public Sub New(Grupos_Selecionados As IEnumerable(Of Grupos_Funcionarios_Detalhe))
        If Grupos_Selecionados IsNot Nothing Then
            For Each Grupo In Grupos_Selecionados
                Grupos_Adicionados.Add(Grupo)
            Next
        End If
    End Sub

    ''' <summary>The filters of the group search (kept per user for this screen).</summary>
    Public ReadOnly Property Controlador_Filtro As New Classe_Configuracoes_Filtros_Funcionarios("Adicionar_Grupos")

    ''' <summary>The groups found that are not chosen.</summary>
    Public ReadOnly Property Grupos As New ObservableCollection(Of Grupos_Funcionarios_Detalhe)

    ''' <summary>The groups chosen.</summary>
    Public ReadOnly Property Grupos_Adicionados As New ObservableCollection(Of Grupos_Funcionarios_Detalhe)

    Public ReadOnly Property Lista_Grupos_Adicionados As ObservableCollection(Of Grupos_Funcionarios_Detalhe)
        Get
            Return Grupos_Adicionados
        End Get
    End Property

    ''' <summary>Lists the groups whose name or code holds Texto, leaving out the chosen ones.</summary>
    Public Sub Pesquisar_Grupos(Texto As String)
        Dim Escolhidos = Grupos_Adicionados.Select(Function(G) G.Ordem).ToList()
        Dim Busca = If(Texto, "").Trim()
        Dim Encontrados As List(Of Grupos_Funcionarios)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Consulta = Contexto.Set(Of Grupos_Funcionarios)().AsNoTracking().Where(Function(G) Not Escolhidos.Contains(G.Ordem))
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

    ''' <summary>Chooses the groups (those not chosen yet).</summary>
    Public Sub Incluir_Lista(Itens As IEnumerable(Of Grupos_Funcionarios_Detalhe))
        For Each Grupo In Itens.ToList()
            If Not Grupos_Adicionados.Any(Function(G) G.Ordem = Grupo.Ordem) Then Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub() Grupos_Adicionados.Add(Grupo))
            Dim Encontrado = Grupos.FirstOrDefault(Function(G) G.Ordem = Grupo.Ordem)
            If Encontrado IsNot Nothing Then Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub() Grupos.Remove(Encontrado))
        Next
    End Sub

    ''' <summary>Takes out of the chosen list all the groups (Todos) or those of Itens; they return to the found list.</summary>
    Public Sub Remover_Lista(Todos As Boolean, Optional Itens As IEnumerable(Of Grupos_Funcionarios_Detalhe) = Nothing)
        Dim Remover = If(Todos OrElse Itens Is Nothing, Grupos_Adicionados.ToList(), Itens.ToList())
        For Each Grupo In Remover
            Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub() Grupos_Adicionados.Remove(Grupo))
            If Not Grupos.Any(Function(G) G.Ordem = Grupo.Ordem) Then Classe_Adicionar_Funcionarios.Executar_Na_Tela(_Contexto_Tela, Sub() Grupos.Add(Grupo))
        Next
    End Sub

    ''' <summary>
    ''' Confirms the choice: the chosen groups are read again (a group deleted meanwhile leaves the list) while Espera
    ''' shows over Tela and the two buttons are off. True when the choice could be confirmed.
    ''' </summary>
    Public Async Function Gravar(Tela As UIElement, Espera As UIElement, B_Gravar As UIElement, B_Voltar As UIElement) As Task(Of Boolean)
        For Each Elemento In {B_Gravar, B_Voltar}
            If Elemento IsNot Nothing Then Elemento.IsEnabled = False
        Next
        If Espera IsNot Nothing Then Espera.Visibility = Visibility.Visible
        If Tela IsNot Nothing Then Tela.IsEnabled = False
        Try
            Dim Ordens = Grupos_Adicionados.Select(Function(G) G.Ordem).ToList()
            Dim Existentes = Await Task.Run(Function()
                                                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                                    Return Contexto.Set(Of Grupos_Funcionarios)().Where(Function(G) Ordens.Contains(G.Ordem)).Select(Function(G) G.Ordem).ToList()
                                                End Using
                                            End Function)
            For Each Grupo In Grupos_Adicionados.Where(Function(G) Not Existentes.Contains(G.Ordem)).ToList()
                Grupos_Adicionados.Remove(Grupo)
            Next
            Return True
        Finally
            For Each Elemento In {B_Gravar, B_Voltar, Tela}
                If Elemento IsNot Nothing Then Elemento.IsEnabled = True
            Next
            If Espera IsNot Nothing Then Espera.Visibility = Visibility.Collapsed
        End Try
    End Function

End Class
