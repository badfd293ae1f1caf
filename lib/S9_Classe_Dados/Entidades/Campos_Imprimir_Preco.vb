Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Campos_Imprimir_Preco: a column of a price list layout (Configuracao_Imprimir_Precos), at its
''' position, with its width in cm: a field of the product (Campo) or the prices of a price table (Ordem_Tabela_Precos,
''' named Nome).
''' </summary>
Public Class Campos_Imprimir_Preco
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

    Private _Posicao As Integer
    Public Property Posicao As Integer
        Get
            Return _Posicao
        End Get
        Set(value As Integer)
            SetProperty(_Posicao, value)
        End Set
    End Property

    Private _Campo As String
    Public Property Campo As String
        Get
            Return _Campo
        End Get
        Set(value As String)
            SetProperty(_Campo, value)
        End Set
    End Property

    Private _Ordem_Tabela_Precos As Integer
    Public Property Ordem_Tabela_Precos As Integer
        Get
            Return _Ordem_Tabela_Precos
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Precos, value)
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

    Private _Largura As Decimal
    Public Property Largura As Decimal
        Get
            Return _Largura
        End Get
        Set(value As Decimal)
            SetProperty(_Largura, value)
        End Set
    End Property

End Class
