Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Usuarios_Ativos.
''' </summary>
Public Class View_Usuarios_Ativos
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

    Private _Selecionado As Boolean
    Public Property Selecionado As Boolean
        Get
            Return _Selecionado
        End Get
        Set(value As Boolean)
            SetProperty(_Selecionado, value)
        End Set
    End Property

End Class
