Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Transferencia_Detalhes.
''' </summary>
Public Class Movimento_Transferencia_Detalhes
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

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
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

    Private _Descricao As String
    ''' <summary>The description of the transfer.</summary>
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Situacao As String
    ''' <summary>The situation of the transfer (pending or effected).</summary>
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Data As Date?
    ''' <summary>The day the transfer was effected.</summary>
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

End Class
