Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Transferencias.
''' </summary>
Public Class Movimento_Transferencias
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

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Tipo_Transferencia As String
    Public Property Tipo_Transferencia As String
        Get
            Return _Tipo_Transferencia
        End Get
        Set(value As String)
            SetProperty(_Tipo_Transferencia, value)
        End Set
    End Property

    Private _Data_Transferencia As Date?
    Public Property Data_Transferencia As Date?
        Get
            Return _Data_Transferencia
        End Get
        Set(value As Date?)
            SetProperty(_Data_Transferencia, value)
        End Set
    End Property

    Private _Ordem_Filial_Para As Integer
    Public Property Ordem_Filial_Para As Integer
        Get
            Return _Ordem_Filial_Para
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial_Para, value)
        End Set
    End Property

    Private _Ordem_Operacao_Entrada As Integer
    Public Property Ordem_Operacao_Entrada As Integer
        Get
            Return _Ordem_Operacao_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Entrada, value)
        End Set
    End Property

    Private _Ordem_Movimento_Entrada As Integer
    Public Property Ordem_Movimento_Entrada As Integer
        Get
            Return _Ordem_Movimento_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Entrada, value)
        End Set
    End Property

    Private _Mostrar_Preco As Boolean
    Public Property Mostrar_Preco As Boolean
        Get
            Return _Mostrar_Preco
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Preco, value)
        End Set
    End Property

    Private _Filiais_Para_Email As String
    Public Property Filiais_Para_Email As String
        Get
            Return _Filiais_Para_Email
        End Get
        Set(value As String)
            SetProperty(_Filiais_Para_Email, value)
        End Set
    End Property

    Private _Configuracao_Email As String
    Public Property Configuracao_Email As String
        Get
            Return _Configuracao_Email
        End Get
        Set(value As String)
            SetProperty(_Configuracao_Email, value)
        End Set
    End Property

    Private _Ordem_Usuario_Confirmou As Integer
    ''' <summary>The employee who effected the transfer.</summary>
    Public Property Ordem_Usuario_Confirmou As Integer
        Get
            Return _Ordem_Usuario_Confirmou
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Usuario_Confirmou, value)
        End Set
    End Property

End Class
