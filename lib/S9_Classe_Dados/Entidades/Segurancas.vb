Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Segurancas.
''' </summary>
Public Class Segurancas
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Alterar As Boolean
    Public Property Alterar As Boolean
        Get
            Return _Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Alterar, value)
        End Set
    End Property

    Private _Apagar As Boolean
    Public Property Apagar As Boolean
        Get
            Return _Apagar
        End Get
        Set(value As Boolean)
            SetProperty(_Apagar, value)
        End Set
    End Property

    Private _Gravar As Boolean
    Public Property Gravar As Boolean
        Get
            Return _Gravar
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar, value)
        End Set
    End Property

    Private _Habilita_Alterar As Boolean
    Public Property Habilita_Alterar As Boolean
        Get
            Return _Habilita_Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Alterar, value)
        End Set
    End Property

    Private _Habilita_Apagar As Boolean
    Public Property Habilita_Apagar As Boolean
        Get
            Return _Habilita_Apagar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Apagar, value)
        End Set
    End Property

    Private _Habilita_Gravar As Boolean
    Public Property Habilita_Gravar As Boolean
        Get
            Return _Habilita_Gravar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Gravar, value)
        End Set
    End Property

    Private _Funcionario As Integer
    ''' <summary>Ordem of the employee the right belongs to.</summary>
    Public Property Funcionario As Integer
        Get
            Return _Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Funcionario, value)
        End Set
    End Property

    Private _Codigo As Integer
    ''' <summary>Code of the security item (a screen group or a single option) the right is about.</summary>
    Public Property Codigo As Integer
        Get
            Return _Codigo
        End Get
        Set(value As Integer)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Grupo As String = ""
    Public Property Grupo As String
        Get
            Return _Grupo
        End Get
        Set(value As String)
            SetProperty(_Grupo, value)
        End Set
    End Property

    Private _Opcao As Boolean
    ''' <summary>True when the item is a single option of the system rather than a screen group.</summary>
    Public Property Opcao As Boolean
        Get
            Return _Opcao
        End Get
        Set(value As Boolean)
            SetProperty(_Opcao, value)
        End Set
    End Property

    ''' <summary>The screen group of a group entry (its Grupo and Codigo), Nothing for an option; the employee screen reads it.</summary>
    Public ReadOnly Property Grupo_Sistema As Segurancas
        Get
            Return If(Opcao, Nothing, Me)
        End Get
    End Property

    ''' <summary>The single option of an option entry (its Codigo and Descricao), Nothing for a screen group; the employee screen reads it.</summary>
    Public ReadOnly Property Opcao_Sistema As Segurancas
        Get
            Return If(Opcao, Me, Nothing)
        End Get
    End Property

    ''' <summary>The option's description, as the security items list it (kept while the row is edited, not stored).</summary>
    <NotMapped>
    Public Property Descricao As String = ""

    Public Sub Seta_Funcionario(Funcionario As Integer)
        Me.Funcionario = Funcionario
    End Sub

    ''' <summary>Item: a security item of S9_Funcoes (its Codigo and Grupo).</summary>
    Public Sub Initialize_Opcao(Item As Object)
        Codigo = CInt(Item.Codigo)
        Grupo = CStr(Item.Grupo)
        Descricao = CStr(Item.Descricao)
        Opcao = True
    End Sub

    Public Sub Initialize_Grupo(Codigo As Integer, Grupo As String)
        Me.Codigo = Codigo
        Me.Grupo = Grupo
        Opcao = False
    End Sub

End Class
