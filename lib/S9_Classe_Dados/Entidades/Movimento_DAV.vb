Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_DAV: the DAV-OS data typed for a movement saved as a DAV-OS.
''' </summary>
Public Class Movimento_DAV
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

    Private _DAV_OS_Detalhe1 As String
    Public Property DAV_OS_Detalhe1 As String
        Get
            Return _DAV_OS_Detalhe1
        End Get
        Set(value As String)
            SetProperty(_DAV_OS_Detalhe1, value)
        End Set
    End Property

End Class
