Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The "my list" of the list screens (Tela_Minha_Lista): the rows the search controller found (Lista_Filtrada, refilled
''' at each of its searches without the rows already taken) and the user's own list (Minha_Lista) gathered from them.
''' The screen's action works on Lista_Selecionados: the user's list when it has rows, else the rows selected in the
''' found ones; its sum (and gross sum) come from the functions the screen gives. Rows are told apart by Funcao_PK
''' when given.
''' </summary>
Public Class Classe_Minha_Lista(Of Entidade As {Class, New}, Entidade_Edicao, Classe_Controlador_Busca As S9Classe_Dados(Of Entidade))
    Inherits BindableBase

    Private ReadOnly _Controlador_Dados As Classe_Controlador_Busca
    Private ReadOnly _Funcao_Valor_Somatoria As Func(Of Entidade_Edicao, Decimal)
    Private ReadOnly _Funcao_PK As Func(Of Entidade_Edicao, Object)
    Private ReadOnly _Funcao_Valor_Bruto_Somatoria As Func(Of Entidade_Edicao, Decimal)

    Public Sub New(Controlador_Busca As Classe_Controlador_Busca, Funcao_Valor_Somatoria As Func(Of Entidade_Edicao, Decimal),
                   Optional Funcao_PK As Func(Of Entidade_Edicao, Object) = Nothing,
                   Optional Funcao_Valor_Bruto_Somatoria As Func(Of Entidade_Edicao, Decimal) = Nothing)
        _Controlador_Dados = Controlador_Busca
        _Funcao_Valor_Somatoria = Funcao_Valor_Somatoria
        _Funcao_PK = Funcao_PK
        _Funcao_Valor_Bruto_Somatoria = Funcao_Valor_Bruto_Somatoria
        If Controlador_Busca IsNot Nothing Then AddHandler Controlador_Busca.Pesquisa_Concluida, AddressOf Controlador_Dados_Pesquisa_Concluida
        AddHandler Minha_Lista.CollectionChanged, Sub() Atualiza_Somatorias()
        AddHandler Lista_Filtrada_Selecionados.CollectionChanged, Sub() Atualiza_Somatorias()
    End Sub

    ''' <summary>The search controller of the screen.</summary>
    Public ReadOnly Property Controlador_Dados As Classe_Controlador_Busca
        Get
            Return _Controlador_Dados
        End Get
    End Property

    Private _Lista_Filtrada As New ObservableCollection(Of Entidade_Edicao)
    ''' <summary>The rows found by the last search that are not in the user's list.</summary>
    Public ReadOnly Property Lista_Filtrada As ObservableCollection(Of Entidade_Edicao)
        Get
            Return _Lista_Filtrada
        End Get
    End Property

    Public ReadOnly Property Lista_Filtrada_Selecionados As New ObservableCollection(Of Entidade_Edicao)
    Public ReadOnly Property Minha_Lista As New ObservableCollection(Of Entidade_Edicao)
    Public ReadOnly Property Minha_Lista_Selecionados As New ObservableCollection(Of Entidade_Edicao)

    ''' <summary>Whether the screen shows the gross sum too.</summary>
    Private _Mostrar_Valor_Bruto As Boolean
    Public Property Mostrar_Valor_Bruto As Boolean
        Get
            Return _Mostrar_Valor_Bruto
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Valor_Bruto, value)
        End Set
    End Property

    ''' <summary>The rows the screen's action works on: the user's list, or the found rows selected when it is empty.</summary>
    Public ReadOnly Property Lista_Selecionados As List(Of Entidade_Edicao)
        Get
            Return If(Minha_Lista.Count > 0, Minha_Lista.ToList(), Lista_Filtrada_Selecionados.ToList())
        End Get
    End Property

    Public ReadOnly Property Valor_Somatoria_Lista_Selecionados As Decimal
        Get
            If _Funcao_Valor_Somatoria Is Nothing Then Return 0D
            Return Lista_Selecionados.Sum(Function(Item) _Funcao_Valor_Somatoria(Item))
        End Get
    End Property

    Public ReadOnly Property Valor_Bruto_Somatoria_Lista_Selecionados As Decimal
        Get
            If _Funcao_Valor_Bruto_Somatoria Is Nothing Then Return 0D
            Return Lista_Selecionados.Sum(Function(Item) _Funcao_Valor_Bruto_Somatoria(Item))
        End Get
    End Property

    ''' <summary>Moves the selected found rows into the user's list (a row already there is not added twice).</summary>
    Public Sub Adicionar_Selecionados()
        For Each Item In Lista_Filtrada_Selecionados.ToList()
            If Not Contem(Minha_Lista, Item) Then Minha_Lista.Add(Item)
            Lista_Filtrada.Remove(Item)
        Next
        Lista_Filtrada_Selecionados.Clear()
        Atualiza_Somatorias()
    End Sub

    ''' <summary>Takes the selected rows out of the user's list, back among the found ones.</summary>
    Public Sub Remover_Selecionardos_Minha_Lista()
        For Each Item In Minha_Lista_Selecionados.ToList()
            Minha_Lista.Remove(Item)
            If Not Contem(Lista_Filtrada, Item) Then Lista_Filtrada.Add(Item)
        Next
        Minha_Lista_Selecionados.Clear()
        Atualiza_Somatorias()
    End Sub

    ''' <summary>Whether the list holds the row (by Funcao_PK when given).</summary>
    Public Function Contem(Lista As IEnumerable(Of Entidade_Edicao), Item As Entidade_Edicao) As Boolean
        If _Funcao_PK Is Nothing Then Return Lista.Contains(Item)
        Dim Chave = _Funcao_PK(Item)
        Return Lista.Any(Function(Outro) Equals(_Funcao_PK(Outro), Chave))
    End Function

    ''' <summary>Each search of the search controller gives the found rows again, less those in the user's list.</summary>
    Private Sub Controlador_Dados_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        Dim Encontrados As New ObservableCollection(Of Entidade_Edicao)
        If e.Exception Is Nothing AndAlso _Controlador_Dados.Lista IsNot Nothing Then
            For Each Linha In _Controlador_Dados.Lista
                Dim Item = DirectCast(Linha, Entidade_Edicao)
                If Not Contem(Minha_Lista, Item) Then Encontrados.Add(Item)
            Next
        End If
        _Lista_Filtrada = Encontrados
        Envia_Propriedade_Alterada("Lista_Filtrada")
    End Sub

    Private Sub Atualiza_Somatorias()
        Envia_Propriedade_Alterada("Lista_Selecionados")
        Envia_Propriedade_Alterada("Valor_Somatoria_Lista_Selecionados")
        Envia_Propriedade_Alterada("Valor_Bruto_Somatoria_Lista_Selecionados")
    End Sub

End Class
