Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Prod_Serv_Exportacao: the export data of an item of a movement (drawback
''' act, export registration, the note that exported it and the quantity exported).
''' </summary>
Public Class Movimento_Prod_Serv_Exportacao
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
    Public Property Ordem_Movimento_Prod_Serv As Integer
        Get
            Return _Ordem_Movimento_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Prod_Serv, value)
        End Set
    End Property

    Private _Ato_Concessao As String
    Public Property Ato_Concessao As String
        Get
            Return _Ato_Concessao
        End Get
        Set(value As String)
            SetProperty(_Ato_Concessao, value)
        End Set
    End Property

    Private _Numero_Registro_Exportacao As String
    Public Property Numero_Registro_Exportacao As String
        Get
            Return _Numero_Registro_Exportacao
        End Get
        Set(value As String)
            SetProperty(_Numero_Registro_Exportacao, value)
        End Set
    End Property

    Private _Chave_NFe As String
    Public Property Chave_NFe As String
        Get
            Return _Chave_NFe
        End Get
        Set(value As String)
            SetProperty(_Chave_NFe, value)
        End Set
    End Property

    Private _Quantidade_Exportada As Decimal
    Public Property Quantidade_Exportada As Decimal
        Get
            Return _Quantidade_Exportada
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Exportada, value)
        End Set
    End Property

    Private _Vencimento As Date?
    Public Property Vencimento As Date?
        Get
            Return _Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Vencimento, value)
        End Set
    End Property

End Class
