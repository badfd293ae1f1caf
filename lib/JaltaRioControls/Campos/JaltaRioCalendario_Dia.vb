Imports System.ComponentModel

''' <summary>
''' Um dia da vista do mês do JaltaRioCalendario: a data (Informacao), o modelo com que a tela quer
''' mostrá-lo ("Feriado", "Atual" ...) e quantos compromissos tem.
''' </summary>
Public Class JaltaRioCalendario_Dia
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Template_Exibir As String = ""
    Private _Quantidade_Compromissos As Integer

    Public Property Informacao As Object

    Public Property Template_Exibir As String
        Get
            Return _Template_Exibir
        End Get
        Set(value As String)
            _Template_Exibir = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Template_Exibir"))
        End Set
    End Property

    Public Property Quantidade_Compromissos As Integer
        Get
            Return _Quantidade_Compromissos
        End Get
        Set(value As Integer)
            _Quantidade_Compromissos = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Quantidade_Compromissos"))
        End Set
    End Property

End Class
