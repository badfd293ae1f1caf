Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_FCI.
''' </summary>
Public Class Prod_Serv_FCI
    Inherits Prod_Serv_FCIBase

    Private _FCI As String
    Public Property FCI As String
        Get
            Return _FCI
        End Get
        Set(value As String)
            SetProperty(_FCI, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Percentual As Decimal
    ''' <summary>The imported share of the product (its import content) the FCI states.</summary>
    Public Property Percentual As Decimal
        Get
            Return _Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

End Class
