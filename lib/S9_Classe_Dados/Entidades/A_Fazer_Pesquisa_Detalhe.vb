Imports JaltaRio_Classe_Dados

''' <summary>
''' A to-do item as the to-do search lists it (the columns of A_Fazer that the list shows); A_Fazer adds the
''' rest. Ordem_Funcionario: who wrote it.
''' </summary>
Public Class A_Fazer_Pesquisa_Detalhe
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

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

    Private _Prioridade As Integer
    Public Property Prioridade As Integer
        Get
            Return _Prioridade
        End Get
        Set(value As Integer)
            SetProperty(_Prioridade, value)
        End Set
    End Property

    Private _Terminar_Ate As Date?
    Public Property Terminar_Ate As Date?
        Get
            Return _Terminar_Ate
        End Get
        Set(value As Date?)
            SetProperty(_Terminar_Ate, value)
        End Set
    End Property

    Private _Concluido As Boolean
    Public Property Concluido As Boolean
        Get
            Return _Concluido
        End Get
        Set(value As Boolean)
            SetProperty(_Concluido, value)
        End Set
    End Property

    Private _Ordem_Area As Integer
    Public Property Ordem_Area As Integer
        Get
            Return _Ordem_Area
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Area, value)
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

End Class
