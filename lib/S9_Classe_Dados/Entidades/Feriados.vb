Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Feriados.
''' </summary>
Public Class Feriados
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

    Private _Data_Feriado As Date?
    Public Property Data_Feriado As Date?
        Get
            Return _Data_Feriado
        End Get
        Set(value As Date?)
            SetProperty(_Data_Feriado, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>The branch the holiday is kept for.</summary>
    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

End Class
