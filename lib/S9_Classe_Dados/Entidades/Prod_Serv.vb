Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv.
''' </summary>
Public Class Prod_Serv
    Inherits Prod_Serv_Busca

    Private _Apelido As String
    Public Property Apelido As String
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
        End Set
    End Property

    Private _Bloqueado_Movimento As Boolean
    Public Property Bloqueado_Movimento As Boolean
        Get
            Return _Bloqueado_Movimento
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado_Movimento, value)
        End Set
    End Property

    Private _Controla_Estoque As Decimal
    Public Property Controla_Estoque As Decimal
        Get
            Return _Controla_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Controla_Estoque, value)
        End Set
    End Property

    Private _Nova As String
    Public Property Nova As String
        Get
            Return _Nova
        End Get
        Set(value As String)
            SetProperty(_Nova, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _Ordem_Moeda As Integer
    Public Property Ordem_Moeda As Integer
        Get
            Return _Ordem_Moeda
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Moeda, value)
        End Set
    End Property

    Private _Preco_Fracionado_Casas_Decimais As Decimal
    Public Property Preco_Fracionado_Casas_Decimais As Decimal
        Get
            Return _Preco_Fracionado_Casas_Decimais
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Fracionado_Casas_Decimais, value)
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

End Class
