Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Ultimos_Acessos.
''' </summary>
Public Class Ultimos_Acessos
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

    Private _Codigo_Inteiro As Integer
    Public Property Codigo_Inteiro As Integer
        Get
            Return _Codigo_Inteiro
        End Get
        Set(value As Integer)
            SetProperty(_Codigo_Inteiro, value)
        End Set
    End Property

    Private _Codigo_Long As String
    Public Property Codigo_Long As String
        Get
            Return _Codigo_Long
        End Get
        Set(value As String)
            SetProperty(_Codigo_Long, value)
        End Set
    End Property

    Private _Codigo_String As String
    Public Property Codigo_String As String
        Get
            Return _Codigo_String
        End Get
        Set(value As String)
            SetProperty(_Codigo_String, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Numero_Transacao As String
    Public Property Numero_Transacao As String
        Get
            Return _Numero_Transacao
        End Get
        Set(value As String)
            SetProperty(_Numero_Transacao, value)
        End Set
    End Property

    Private _State As String
    Public Property State As String
        Get
            Return _State
        End Get
        Set(value As String)
            SetProperty(_State, value)
        End Set
    End Property

    ' Whose access it is: the branch, the employee and the screen (the search's name).
    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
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

    Private _Tela As String
    Public Property Tela As String
        Get
            Return _Tela
        End Get
        Set(value As String)
            SetProperty(_Tela, value)
        End Set
    End Property

    Private _Data_Acesso As Date
    Public Property Data_Acesso As Date
        Get
            Return _Data_Acesso
        End Get
        Set(value As Date)
            SetProperty(_Data_Acesso, value)
        End Set
    End Property

End Class
