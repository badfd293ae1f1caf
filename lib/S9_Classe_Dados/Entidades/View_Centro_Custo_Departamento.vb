Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Centro_Custo_Departamento.
''' </summary>
Public Class View_Centro_Custo_Departamento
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

    Private _Codigo_Departamento As String
    Public Property Codigo_Departamento As String
        Get
            Return _Codigo_Departamento
        End Get
        Set(value As String)
            SetProperty(_Codigo_Departamento, value)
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

    Private _Nome_Departamento As String
    Public Property Nome_Departamento As String
        Get
            Return _Nome_Departamento
        End Get
        Set(value As String)
            SetProperty(_Nome_Departamento, value)
        End Set
    End Property

    Private _Ordem_Centro_Custo As Integer
    Public Property Ordem_Centro_Custo As Integer
        Get
            Return _Ordem_Centro_Custo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Centro_Custo, value)
        End Set
    End Property

    Private _Ordem_Departamento As Integer
    Public Property Ordem_Departamento As Integer
        Get
            Return _Ordem_Departamento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Departamento, value)
        End Set
    End Property

    Private _Percentual As Decimal
    ''' <summary>The department's share of the cost centre's costs, in percent.</summary>
    Public Property Percentual As Decimal
        Get
            Return _Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual, value)
        End Set
    End Property

End Class
