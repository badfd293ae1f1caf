Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Frete_Peso: one weight range (Peso_Inicial to Peso_Final) of the prices of a state
''' (Frete_Estado), with the value of the first and of each additional unit.
''' </summary>
Public Class Frete_Peso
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

    Private _Peso_Inicial As Decimal
    Public Property Peso_Inicial As Decimal
        Get
            Return _Peso_Inicial
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Inicial, value)
        End Set
    End Property

    Private _Peso_Final As Decimal
    Public Property Peso_Final As Decimal
        Get
            Return _Peso_Final
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Final, value)
        End Set
    End Property

    Private _Valor_Primeiro As Decimal
    Public Property Valor_Primeiro As Decimal
        Get
            Return _Valor_Primeiro
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Primeiro, value)
        End Set
    End Property

    Private _Valor_Adicional As Decimal
    Public Property Valor_Adicional As Decimal
        Get
            Return _Valor_Adicional
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Adicional, value)
        End Set
    End Property

End Class
