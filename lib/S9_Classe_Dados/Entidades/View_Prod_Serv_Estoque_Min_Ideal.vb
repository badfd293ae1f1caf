Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Estoque_Min_Ideal.
''' </summary>
Public Class View_Prod_Serv_Estoque_Min_Ideal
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

    Private _Estoque_Ideal As Decimal
    Public Property Estoque_Ideal As Decimal
        Get
            Return _Estoque_Ideal
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Ideal, value)
        End Set
    End Property

    Private _Estoque_Minimo As Decimal
    Public Property Estoque_Minimo As Decimal
        Get
            Return _Estoque_Minimo
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Minimo, value)
        End Set
    End Property

End Class
