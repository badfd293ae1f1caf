Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_DI: an import declaration (DI) of an item of a movement, with its
''' customs clearance and the acquirer of an import on behalf of others.
''' </summary>
Public Class View_Movimento_Prod_Serv_DI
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

    Private _Ordem_Movimento_Prod_Serv As Integer
    ''' <summary>The item of the movement the declaration belongs to.</summary>
    Public Property Ordem_Movimento_Prod_Serv As Integer
        Get
            Return _Ordem_Movimento_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Prod_Serv, value)
        End Set
    End Property

    Private _Numero_DI As String
    Public Property Numero_DI As String
        Get
            Return _Numero_DI
        End Get
        Set(value As String)
            SetProperty(_Numero_DI, value)
        End Set
    End Property

    Private _Data_Registro As Date?
    Public Property Data_Registro As Date?
        Get
            Return _Data_Registro
        End Get
        Set(value As Date?)
            SetProperty(_Data_Registro, value)
        End Set
    End Property

    Private _Ordem_Exportador As Integer
    ''' <summary>The foreign supplier (exporter).</summary>
    Public Property Ordem_Exportador As Integer
        Get
            Return _Ordem_Exportador
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Exportador, value)
        End Set
    End Property

    Private _Local_Desembaraco As String
    Public Property Local_Desembaraco As String
        Get
            Return _Local_Desembaraco
        End Get
        Set(value As String)
            SetProperty(_Local_Desembaraco, value)
        End Set
    End Property

    Private _UF_Desembaraco As String
    Public Property UF_Desembaraco As String
        Get
            Return _UF_Desembaraco
        End Get
        Set(value As String)
            SetProperty(_UF_Desembaraco, value)
        End Set
    End Property

    Private _Data_Desembaraco As Date?
    Public Property Data_Desembaraco As Date?
        Get
            Return _Data_Desembaraco
        End Get
        Set(value As Date?)
            SetProperty(_Data_Desembaraco, value)
        End Set
    End Property

    Private _Via_Transporte As String
    ''' <summary>Code of the international transport (1 sea, 2 river, 4 air ...).</summary>
    Public Property Via_Transporte As String
        Get
            Return _Via_Transporte
        End Get
        Set(value As String)
            SetProperty(_Via_Transporte, value)
        End Set
    End Property

    Private _Valor_AFRMM As Decimal
    ''' <summary>Additional freight for the renewal of the merchant navy (sea transport).</summary>
    Public Property Valor_AFRMM As Decimal
        Get
            Return _Valor_AFRMM
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_AFRMM, value)
        End Set
    End Property

    Private _Forma_Importacao As String
    ''' <summary>1 on its own account, 2 on behalf of others, 3 by order.</summary>
    Public Property Forma_Importacao As String
        Get
            Return _Forma_Importacao
        End Get
        Set(value As String)
            SetProperty(_Forma_Importacao, value)
        End Set
    End Property

    Private _CNPJ_Adquirente As String
    Public Property CNPJ_Adquirente As String
        Get
            Return _CNPJ_Adquirente
        End Get
        Set(value As String)
            SetProperty(_CNPJ_Adquirente, value)
        End Set
    End Property

    Private _UF_Adquirente As String
    Public Property UF_Adquirente As String
        Get
            Return _UF_Adquirente
        End Get
        Set(value As String)
            SetProperty(_UF_Adquirente, value)
        End Set
    End Property

End Class
