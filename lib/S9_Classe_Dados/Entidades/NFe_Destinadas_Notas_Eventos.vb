Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Destinadas_Notas_Eventos.
''' </summary>
Public Class NFe_Destinadas_Notas_Eventos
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

    Private _Xml_Evento As String
    Public Property Xml_Evento As String
        Get
            Return _Xml_Evento
        End Get
        Set(value As String)
            SetProperty(_Xml_Evento, value)
        End Set
    End Property

    Private _Xml_Retorno As String
    Public Property Xml_Retorno As String
        Get
            Return _Xml_Retorno
        End Get
        Set(value As String)
            SetProperty(_Xml_Retorno, value)
        End Set
    End Property

End Class
