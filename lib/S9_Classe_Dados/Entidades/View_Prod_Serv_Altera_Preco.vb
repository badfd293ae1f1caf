Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Altera_Preco.
''' </summary>
Public Class View_Prod_Serv_Altera_Preco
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

    Private _Nova As String
    Public Property Nova As String
        Get
            Return _Nova
        End Get
        Set(value As String)
            SetProperty(_Nova, value)
        End Set
    End Property

    Private _Novo_Preco As Decimal
    Public Property Novo_Preco As Decimal
        Get
            Return _Novo_Preco
        End Get
        Set(value As Decimal)
            SetProperty(_Novo_Preco, value)
        End Set
    End Property

    Private _Preco As Decimal
    Public Property Preco As Decimal
        Get
            Return _Preco
        End Get
        Set(value As Decimal)
            If SetProperty(_Preco, value) Then Envia_Propriedade_Alterada("Preco_Tabela")
        End Set
    End Property

    ''' <summary>The price the table holds (Preco), as the prices tab shows it.</summary>
    Public ReadOnly Property Preco_Tabela As Decimal
        Get
            Return Preco
        End Get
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

    Private _Ordem_Tabela_Preco As Integer
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Nome_Tabela_Preco As String
    Public Property Nome_Tabela_Preco As String
        Get
            Return _Nome_Tabela_Preco
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela_Preco, value)
        End Set
    End Property

    ' The branch shown beside the prices (the current one), the product's stock in it and its costs there.
    Private _Codigo_Filial As String
    Public Property Codigo_Filial As String
        Get
            Return _Codigo_Filial
        End Get
        Set(value As String)
            SetProperty(_Codigo_Filial, value)
        End Set
    End Property

    Private _Razao_Social_Filial As String
    Public Property Razao_Social_Filial As String
        Get
            Return _Razao_Social_Filial
        End Get
        Set(value As String)
            SetProperty(_Razao_Social_Filial, value)
        End Set
    End Property

    Private _Qtde_Estoque As Decimal
    Public Property Qtde_Estoque As Decimal
        Get
            Return _Qtde_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Estoque, value)
        End Set
    End Property

    Private _Preco_Primeira_Compra As Decimal
    Public Property Preco_Primeira_Compra As Decimal
        Get
            Return _Preco_Primeira_Compra
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Primeira_Compra, value)
        End Set
    End Property

    Private _Preco_Medio As Decimal
    Public Property Preco_Medio As Decimal
        Get
            Return _Preco_Medio
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Medio, value)
        End Set
    End Property

    Private _Ultimo_Preco As Decimal
    Public Property Ultimo_Preco As Decimal
        Get
            Return _Ultimo_Preco
        End Get
        Set(value As Decimal)
            SetProperty(_Ultimo_Preco, value)
        End Set
    End Property

End Class
