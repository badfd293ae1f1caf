Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Ordem_Servico_Importada.
''' </summary>
Public Class Movimento_Ordem_Servico_Importada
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

    Private _Ordem_Movimento_Ordem_Servico As Integer
    Public Property Ordem_Movimento_Ordem_Servico As Integer
        Get
            Return _Ordem_Movimento_Ordem_Servico
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Ordem_Servico, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    ''' <summary>The movement (sale) the service order was imported into.</summary>
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

End Class
