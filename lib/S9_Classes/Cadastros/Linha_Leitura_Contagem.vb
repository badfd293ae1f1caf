Imports JaltaRio_Classe_Dados

''' <summary>
''' A code read in a stock count's keyboard or collector entry: the code, the product's name, its grid item or edition
''' (Descricao_Dinamica), the quantity with its lot or series and, for a code refused, why (Mensagem).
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

    Private _Descricao_Dinamica As String
    Public Property Descricao_Dinamica As String
        Get
            Return _Descricao_Dinamica
        End Get
        Set(value As String)
            SetProperty(_Descricao_Dinamica, value)
        End Set
    End Property

    Private _Qtde_Fracionada_Casas_Decimais As Decimal
    Public Property Qtde_Fracionada_Casas_Decimais As Decimal
        Get
            Return _Qtde_Fracionada_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Fracionada_Casas_Decimais, value)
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

    Private _Lote As String
    Public Property Lote As String
        Get
            Return _Lote
        End Get
        Set(value As String)
            SetProperty(_Lote, value)
        End Set
    End Property

    Private _Data_Fabricacao As Date?
    Public Property Data_Fabricacao As Date?
        Get
            Return _Data_Fabricacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fabricacao, value)
        End Set
    End Property

    Private _Data_Validade As Date?
    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
        End Set
    End Property

    Private _Serie As String
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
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
