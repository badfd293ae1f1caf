Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Dias_Abertos: a day open for work in a branch (the branch's parameter Somente_Dias_Abertos
''' limits the system to open days); closing the day removes it.
''' </summary>
Public Class View_Dias_Abertos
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Dia_Aberto As Date?
    Public Property Dia_Aberto As Date?
        Get
            Return _Dia_Aberto
        End Get
        Set(value As Date?)
            SetProperty(_Dia_Aberto, value)
        End Set
    End Property

End Class
