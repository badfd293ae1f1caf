Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_NCMDetalhe.
''' </summary>
Public Class Prod_Serv_NCMDetalhe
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

    Private _Associacao_NBS As String
    Public Property Associacao_NBS As String
        Get
            Return _Associacao_NBS
        End Get
        Set(value As String)
            SetProperty(_Associacao_NBS, value)
        End Set
    End Property

    Private _Associacao_NCM As String
    Public Property Associacao_NCM As String
        Get
            Return _Associacao_NCM
        End Get
        Set(value As String)
            SetProperty(_Associacao_NCM, value)
        End Set
    End Property

End Class
