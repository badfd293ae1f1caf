Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Consumo_Detalhe.
''' </summary>
Public Class Contas_Consumo_Detalhe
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

    Private _NF_Numero As String
    Public Property NF_Numero As String
        Get
            Return _NF_Numero
        End Get
        Set(value As String)
            SetProperty(_NF_Numero, value)
        End Set
    End Property

    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    Private _Data_Entrada As Date?
    Public Property Data_Entrada As Date?
        Get
            Return _Data_Entrada
        End Get
        Set(value As Date?)
            SetProperty(_Data_Entrada, value)
        End Set
    End Property

    Private _Tipo_Consumo As String
    Public Property Tipo_Consumo As String
        Get
            Return _Tipo_Consumo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Consumo, value)
        End Set
    End Property

    Private _Nome_Fornecedor As String
    Public Property Nome_Fornecedor As String
        Get
            Return _Nome_Fornecedor
        End Get
        Set(value As String)
            SetProperty(_Nome_Fornecedor, value)
        End Set
    End Property

    Private _Valor_Nota As Decimal
    Public Property Valor_Nota As Decimal
        Get
            Return _Valor_Nota
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Nota, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

End Class
