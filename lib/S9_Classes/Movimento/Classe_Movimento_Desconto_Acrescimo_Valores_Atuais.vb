Imports JaltaRio_Classe_Dados

''' <summary>
''' The movement's current totals shown by the discount and surcharge screen: the products', services'
''' and whole totals without and with the discount (or surcharge), and the discount's value and percentage.
''' </summary>
Public Class Classe_Movimento_Desconto_Acrescimo_Valores_Atuais
    Inherits BindableBase

    Private _Preco_Total_Prod_Sem_Desc_Acr As Decimal
    Public Property Preco_Total_Prod_Sem_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Prod_Sem_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Prod_Sem_Desc_Acr, value)
        End Set
    End Property

    Private _Preco_Total_Serv_Sem_Desc_Acr As Decimal
    Public Property Preco_Total_Serv_Sem_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Serv_Sem_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Serv_Sem_Desc_Acr, value)
        End Set
    End Property

    Private _Preco_Total_Geral_Sem_Desc_Acr As Decimal
    Public Property Preco_Total_Geral_Sem_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Geral_Sem_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Geral_Sem_Desc_Acr, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Prod As Decimal
    Public Property Desconto_Acrescimo_Total_Prod As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Prod, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Prod_Percentual As Decimal
    Public Property Desconto_Acrescimo_Total_Prod_Percentual As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Prod_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Prod_Percentual, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Serv As Decimal
    Public Property Desconto_Acrescimo_Total_Serv As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Serv, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Serv_Percentual As Decimal
    Public Property Desconto_Acrescimo_Total_Serv_Percentual As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Serv_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Serv_Percentual, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Geral As Decimal
    Public Property Desconto_Acrescimo_Total_Geral As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Geral
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Geral, value)
        End Set
    End Property

    Private _Desconto_Acrescimo_Total_Geral_Percentual As Decimal
    Public Property Desconto_Acrescimo_Total_Geral_Percentual As Decimal
        Get
            Return _Desconto_Acrescimo_Total_Geral_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Acrescimo_Total_Geral_Percentual, value)
        End Set
    End Property

    Private _Preco_Total_Prod_Com_Desc_Acr As Decimal
    Public Property Preco_Total_Prod_Com_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Prod_Com_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Prod_Com_Desc_Acr, value)
        End Set
    End Property

    Private _Preco_Total_Serv_Com_Desc_Acr As Decimal
    Public Property Preco_Total_Serv_Com_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Serv_Com_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Serv_Com_Desc_Acr, value)
        End Set
    End Property

    Private _Preco_Total_Geral_Com_Desc_Acr As Decimal
    Public Property Preco_Total_Geral_Com_Desc_Acr As Decimal
        Get
            Return _Preco_Total_Geral_Com_Desc_Acr
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Geral_Com_Desc_Acr, value)
        End Set
    End Property

End Class
