Imports JaltaRio_Classe_Dados

''' <summary>
''' A code read in a stock count's keyboard or collector entry: the code, the product's name, the quantity and, for a
''' code refused, why (Mensagem).
''' </summary>
Public Class Linha_Leitura_Contagem
    Inherits BindableBase

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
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

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Private _Mensagem As String
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

End Class
