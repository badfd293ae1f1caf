Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_FCIBase.
''' </summary>
Public Class Prod_Serv_FCIBase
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

    Private _Data_Validade_Lote As Date?
    Public Property Data_Validade_Lote As Date?
        Get
            Return _Data_Validade_Lote
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade_Lote, value)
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

End Class
