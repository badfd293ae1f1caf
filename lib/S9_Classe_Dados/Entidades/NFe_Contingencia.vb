Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Contingencia.
''' </summary>
Public Class NFe_Contingencia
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

    Private _Justificativa As String
    Public Property Justificativa As String
        Get
            Return _Justificativa
        End Get
        Set(value As String)
            SetProperty(_Justificativa, value)
        End Set
    End Property

    Private _Tipo_Contingencia As String
    Public Property Tipo_Contingencia As String
        Get
            Return _Tipo_Contingencia
        End Get
        Set(value As String)
            SetProperty(_Tipo_Contingencia, value)
        End Set
    End Property

End Class
