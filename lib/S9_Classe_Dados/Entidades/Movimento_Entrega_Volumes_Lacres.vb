Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Entrega_Volumes_Lacres: a seal of a delivery volume.
''' </summary>
Public Class Movimento_Entrega_Volumes_Lacres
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

    Private _Ordem_Movimento_Entrega_Volumes As Integer
    Public Property Ordem_Movimento_Entrega_Volumes As Integer
        Get
            Return _Ordem_Movimento_Entrega_Volumes
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Entrega_Volumes, value)
        End Set
    End Property

    Private _Numero_Lacre As String
    Public Property Numero_Lacre As String
        Get
            Return _Numero_Lacre
        End Get
        Set(value As String)
            SetProperty(_Numero_Lacre, value)
        End Set
    End Property

End Class
