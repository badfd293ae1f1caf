Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Tabelas_Preco.
''' </summary>
Public Class Tabelas_Preco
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

    Private _Desconto_Maximo As Decimal
    Public Property Desconto_Maximo As Decimal
        Get
            Return _Desconto_Maximo
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo, value)
        End Set
    End Property

    Private _Desconto_Maximo_Serv As Decimal
    Public Property Desconto_Maximo_Serv As Decimal
        Get
            Return _Desconto_Maximo_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo_Serv, value)
        End Set
    End Property

    Private _GetBindingExpression As String
    Public Property GetBindingExpression As String
        Get
            Return _GetBindingExpression
        End Get
        Set(value As String)
            SetProperty(_GetBindingExpression, value)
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

    ''' <summary>The forms of payment a sale of the table's prices may be received in (as the customer's Compra_* fields).</summary>
    Private _Compra_Cartao_Convenio As Boolean = True
    Public Property Compra_Cartao_Convenio As Boolean
        Get
            Return _Compra_Cartao_Convenio
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cartao_Convenio, value)
        End Set
    End Property

    Private _Compra_Cartao_Credito As Boolean = True
    Public Property Compra_Cartao_Credito As Boolean
        Get
            Return _Compra_Cartao_Credito
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cartao_Credito, value)
        End Set
    End Property

    Private _Compra_Cartao_Debito As Boolean = True
    Public Property Compra_Cartao_Debito As Boolean
        Get
            Return _Compra_Cartao_Debito
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cartao_Debito, value)
        End Set
    End Property

    Private _Compra_Cheque As Boolean = True
    Public Property Compra_Cheque As Boolean
        Get
            Return _Compra_Cheque
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cheque, value)
        End Set
    End Property

    Private _Compra_Cheque_Pre As Boolean = True
    Public Property Compra_Cheque_Pre As Boolean
        Get
            Return _Compra_Cheque_Pre
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cheque_Pre, value)
        End Set
    End Property

    Private _Compra_Parcelado_Boleto As Boolean = True
    Public Property Compra_Parcelado_Boleto As Boolean
        Get
            Return _Compra_Parcelado_Boleto
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Boleto, value)
        End Set
    End Property

    Private _Compra_Parcelado_Carne As Boolean = True
    Public Property Compra_Parcelado_Carne As Boolean
        Get
            Return _Compra_Parcelado_Carne
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Carne, value)
        End Set
    End Property

    Private _Compra_Parcelado_Carteira As Boolean = True
    Public Property Compra_Parcelado_Carteira As Boolean
        Get
            Return _Compra_Parcelado_Carteira
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Carteira, value)
        End Set
    End Property

End Class
