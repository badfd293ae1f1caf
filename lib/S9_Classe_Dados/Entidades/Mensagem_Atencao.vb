Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Mensagem_Atencao.
''' </summary>
Public Class Mensagem_Atencao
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

    Private _Tag As String
    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            SetProperty(_Tag, value)
        End Set
    End Property

End Class
