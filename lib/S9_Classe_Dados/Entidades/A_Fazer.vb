Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table A_Fazer.
''' </summary>
Public Class A_Fazer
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

    Private _Prioridade As Integer
    Public Property Prioridade As Integer
        Get
            Return _Prioridade
        End Get
        Set(value As Integer)
            SetProperty(_Prioridade, value)
        End Set
    End Property

    Private _Terminar_Ate As String
    Public Property Terminar_Ate As String
        Get
            Return _Terminar_Ate
        End Get
        Set(value As String)
            SetProperty(_Terminar_Ate, value)
        End Set
    End Property

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

End Class
