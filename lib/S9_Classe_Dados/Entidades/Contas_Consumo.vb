Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Consumo.
''' </summary>
Public Class Contas_Consumo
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

    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    Private _NF_Numero As String
    Public Property NF_Numero As String
        Get
            Return _NF_Numero
        End Get
        Set(value As String)
            SetProperty(_NF_Numero, value)
        End Set
    End Property

End Class
