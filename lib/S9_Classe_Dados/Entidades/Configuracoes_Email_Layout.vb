Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Email_Layout.
''' </summary>
Public Class Configuracoes_Email_Layout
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

    Private _Controle_Email As String
    Public Property Controle_Email As String
        Get
            Return _Controle_Email
        End Get
        Set(value As String)
            SetProperty(_Controle_Email, value)
        End Set
    End Property

End Class
