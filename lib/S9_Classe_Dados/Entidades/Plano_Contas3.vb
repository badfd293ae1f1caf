Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Plano_Contas3.
''' </summary>
Public Class Plano_Contas3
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Codigo_Plano_Contas1 As String
    Public Property Codigo_Plano_Contas1 As String
        Get
            Return _Codigo_Plano_Contas1
        End Get
        Set(value As String)
            SetProperty(_Codigo_Plano_Contas1, value)
        End Set
    End Property

    Private _Codigo_Plano_Contas2 As String
    Public Property Codigo_Plano_Contas2 As String
        Get
            Return _Codigo_Plano_Contas2
        End Get
        Set(value As String)
            SetProperty(_Codigo_Plano_Contas2, value)
        End Set
    End Property

    Private _Fixo As Boolean
    Public Property Fixo As Boolean
        Get
            Return _Fixo
        End Get
        Set(value As Boolean)
            SetProperty(_Fixo, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    Private _Nao_Mostrar_Relatorio As Boolean
    Public Property Nao_Mostrar_Relatorio As Boolean
        Get
            Return _Nao_Mostrar_Relatorio
        End Get
        Set(value As Boolean)
            SetProperty(_Nao_Mostrar_Relatorio, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Nome_Plano_Contas1 As String
    Public Property Nome_Plano_Contas1 As String
        Get
            Return _Nome_Plano_Contas1
        End Get
        Set(value As String)
            SetProperty(_Nome_Plano_Contas1, value)
        End Set
    End Property

    Private _Nome_Plano_Contas2 As String
    Public Property Nome_Plano_Contas2 As String
        Get
            Return _Nome_Plano_Contas2
        End Get
        Set(value As String)
            SetProperty(_Nome_Plano_Contas2, value)
        End Set
    End Property

    Private _Plano_Contas2 As String
    Public Property Plano_Contas2 As String
        Get
            Return _Plano_Contas2
        End Get
        Set(value As String)
            SetProperty(_Plano_Contas2, value)
        End Set
    End Property

    Private _Ordem_Plano_Contas2 As Integer
    Public Property Ordem_Plano_Contas2 As Integer
        Get
            Return _Ordem_Plano_Contas2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Plano_Contas2, value)
        End Set
    End Property

    Private _Rec_Desp As String
    ''' <summary>"R" (revenue) or "D" (expense), as its level 1 account: the lookups that offer one kind filter on it.</summary>
    Public Property Rec_Desp As String
        Get
            Return _Rec_Desp
        End Get
        Set(value As String)
            SetProperty(_Rec_Desp, value)
        End Set
    End Property

End Class
