Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Reflection
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The permissions of one employee as the employees register edits them: one Funcionarios_Conf row per permission the
''' screens check (the yes/no properties of the permission classes, Permissoes, named by their ID in the folder of their
''' screen), with the employee's stored value or unmarked. Lista_Filtrada holds the permissions of the folder chosen;
''' Gravar writes them as the rows Permissoes reads.
''' </summary>
Public Class Classe_Permissoes_Funcionario
    Inherits S9Classe_Dados(Of Funcionarios_Conf)

    Private Shared _Catalogo As List(Of Funcionarios_Conf)
    Private _Ordem_Funcionario As Integer = -1
    Private _Lista_Filtrada As New ObservableCollection(Of Funcionarios_Conf)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of Funcionarios_Conf)()
    End Sub

    ''' <summary>The employee whose permissions are listed (-1: none read).</summary>
    Public ReadOnly Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
    End Property

    ''' <summary>A permission was marked or unmarked since the list was read or Inicia_Lista_Validacao_Permissoes_Funcionarios.</summary>
    Public Property Permissoes_Alteradas As Boolean

    ''' <summary>The permissions of the folder chosen (Filtrar).</summary>
    Public ReadOnly Property Lista_Filtrada As ObservableCollection(Of Funcionarios_Conf)
        Get
            Return _Lista_Filtrada
        End Get
    End Property

    ''' <summary>The folders of the permissions, one per screen.</summary>
    Public ReadOnly Property Pastas As List(Of Permissao)
        Get
            Return Catalogo().Select(Function(C) C.Tela).Distinct().OrderBy(Function(P) P).
                Select(Function(P) New Permissao With {.ID = P}).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Every permission the screens check: for each permission class of this library that is built from an employee's
    ''' key, its screen and the yes/no permissions it names.
    ''' </summary>
    Public Shared Function Catalogo() As List(Of Funcionarios_Conf)
        If _Catalogo IsNot Nothing Then Return _Catalogo
        Dim Itens As New List(Of Funcionarios_Conf)
        Dim Tipos As Type()
        Try
            Tipos = GetType(Permissoes).Assembly.GetTypes()
        Catch ex As ReflectionTypeLoadException
            ' Types this machine cannot load (the screen helpers of WPF where WPF is missing) hold no permissions.
            Tipos = ex.Types.Where(Function(T) T IsNot Nothing).ToArray()
        End Try
        For Each Tipo In Tipos.Where(Function(T) T.IsSubclassOf(GetType(Permissoes)) AndAlso Not T.IsAbstract AndAlso Not T.ContainsGenericParameters)
            If Tipo.GetConstructor({GetType(Integer)}) Is Nothing Then Continue For
            Dim Tela As String
            Try
                Tela = DirectCast(Activator.CreateInstance(Tipo, 0), Permissoes).Tela
            Catch
                Continue For
            End Try
            For Each Propriedade In Tipo.GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).Where(Function(P) P.PropertyType Is GetType(Boolean) AndAlso P.Name = P.Name.ToUpperInvariant())
                If Itens.Any(Function(I) I.Tela = Tela AndAlso I.ID = Propriedade.Name) Then Continue For
                Itens.Add(New Funcionarios_Conf With {.Tela = Tela, .ID = Propriedade.Name, .Template = ""})
            Next
        Next
        _Catalogo = Itens.OrderBy(Function(I) I.Tela).ThenBy(Function(I) I.ID).ToList()
        Return _Catalogo
    End Function

    ''' <summary>Reads the permissions of the employee (0: a new employee, all unmarked).</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer)
        _Ordem_Funcionario = Ordem_Funcionario
        Contexto_Lista = Nothing
        Dim Gravadas = Contexto_Lista.Set(Of Funcionarios_Conf)().Where(Function(C) C.Ordem_Funcionario = Ordem_Funcionario).ToList()
        Dim Itens As New List(Of Funcionarios_Conf)
        For Each Item In Catalogo()
            Dim Gravada = Gravadas.FirstOrDefault(Function(C) C.Tela = Item.Tela AndAlso String.Equals(C.ID, Item.ID, StringComparison.OrdinalIgnoreCase))
            If Gravada Is Nothing Then
                Gravada = New Funcionarios_Conf With {.Tela = Item.Tela, .ID = Item.ID, .Template = "", .Ordem_Funcionario = Ordem_Funcionario}
            End If
            Itens.Add(Gravada)
        Next
        ' Permissions stored that no class names any more still belong to the employee.
        Itens.AddRange(Gravadas.Where(Function(G) Not Itens.Contains(G)))
        For Each Item In Itens
            AddHandler Item.PropertyChanged, AddressOf Permissao_Alterada
        Next
        Inicia_Lista_Nao_Editavel(Itens)
        _Lista_Filtrada.Clear()
        Permissoes_Alteradas = False
    End Sub

    Private Sub Permissao_Alterada(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName = "Valor_Boolean" OrElse e.PropertyName = "Valor" OrElse e.PropertyName = "Valor_Money" Then Permissoes_Alteradas = True
    End Sub

    ''' <summary>Shows in Lista_Filtrada the permissions of the folder ID.</summary>
    Public Sub Filtrar(ID As String)
        _Lista_Filtrada.Clear()
        For Each Item In Lista.Cast(Of Funcionarios_Conf)().Where(Function(C) String.Equals(C.Tela, ID, StringComparison.OrdinalIgnoreCase))
            _Lista_Filtrada.Add(Item)
        Next
    End Sub

    ''' <summary>Shows in Lista_Filtrada the permissions of the folder ID.</summary>
    Public Sub Filtrar_Pasta(ID As String)
        Filtrar(ID)
    End Sub

    ''' <summary>Watches the changes from now on (after the permissions were written or a new employee started).</summary>
    Public Sub Inicia_Lista_Validacao_Permissoes_Funcionarios()
        Permissoes_Alteradas = False
    End Sub

    ''' <summary>Writes the permissions of the employee: the rows read are updated, the others are added.</summary>
    Public Sub Gravar(Ordem_Funcionario As Integer)
        For Each Item In Lista.Cast(Of Funcionarios_Conf)()
            Item.Ordem_Funcionario = Ordem_Funcionario
            If Contexto_Lista.Entry(Item).State = EntityState.Detached Then Contexto_Lista.Set(Of Funcionarios_Conf)().Add(Item)
        Next
        Gravar_Lista()
        _Ordem_Funcionario = Ordem_Funcionario
        Permissoes_Alteradas = False
    End Sub

End Class
