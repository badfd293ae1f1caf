Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Compromissos_Agrupamento_Funcionarios: an employee of a grouping of calendars.
''' </summary>
Public Class Compromissos_Agrupamento_Funcionarios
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

    Private _Ordem_Agrupamento As Integer
    Public Property Ordem_Agrupamento As Integer
        Get
            Return _Ordem_Agrupamento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Agrupamento, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Apelido As String
    Public Property Apelido As String
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
        End Set
    End Property

End Class
