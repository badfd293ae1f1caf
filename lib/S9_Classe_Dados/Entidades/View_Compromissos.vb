Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Compromissos.
''' </summary>
Public Class View_Compromissos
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

    Private _Hora_Final_TimeSpan As TimeSpan?
    Public Property Hora_Final_TimeSpan As TimeSpan?
        Get
            Return _Hora_Final_TimeSpan
        End Get
        Set(value As TimeSpan?)
            SetProperty(_Hora_Final_TimeSpan, value)
        End Set
    End Property

    Private _Hora_Inicial_TimeSpan As TimeSpan?
    Public Property Hora_Inicial_TimeSpan As TimeSpan?
        Get
            Return _Hora_Inicial_TimeSpan
        End Get
        Set(value As TimeSpan?)
            SetProperty(_Hora_Inicial_TimeSpan, value)
        End Set
    End Property

End Class
