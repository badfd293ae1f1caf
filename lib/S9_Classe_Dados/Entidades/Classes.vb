Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Classes.
''' </summary>
Public Class Classes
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

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    ''' <summary>How a report of the classes was delivered.</summary>
    Public Enum Enum_Tipo_Impressao
        Nao_Informado
        Tela
        Impresso
        PDF
        Excel
        Word_Matricial
        Word_X
    End Enum

End Class
