Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Contatos_Efetuados_Tipo.
''' </summary>
Public Class View_Contatos_Efetuados_Tipo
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

    Private _Falou_Com As String
    Public Property Falou_Com As String
        Get
            Return _Falou_Com
        End Get
        Set(value As String)
            SetProperty(_Falou_Com, value)
        End Set
    End Property

End Class
