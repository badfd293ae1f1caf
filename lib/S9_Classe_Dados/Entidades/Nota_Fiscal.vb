Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Nota_Fiscal.
''' </summary>
Public Class Nota_Fiscal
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

    Private _Modelo_NF_Enum As String
    Public Property Modelo_NF_Enum As String
        Get
            Return _Modelo_NF_Enum
        End Get
        Set(value As String)
            SetProperty(_Modelo_NF_Enum, value)
        End Set
    End Property

End Class
