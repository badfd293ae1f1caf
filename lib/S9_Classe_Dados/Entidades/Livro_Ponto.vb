Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Livro_Ponto: the times an employee clocked in and out on one day (morning,
''' afternoon, night and extra periods), as "HH:mm".
''' </summary>
Public Class Livro_Ponto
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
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

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Entrada_Manha As String
    Public Property Entrada_Manha As String
        Get
            Return _Entrada_Manha
        End Get
        Set(value As String)
            SetProperty(_Entrada_Manha, value)
        End Set
    End Property

    Private _Saida_Manha As String
    Public Property Saida_Manha As String
        Get
            Return _Saida_Manha
        End Get
        Set(value As String)
            SetProperty(_Saida_Manha, value)
        End Set
    End Property

    Private _Entrada_Tarde As String
    Public Property Entrada_Tarde As String
        Get
            Return _Entrada_Tarde
        End Get
        Set(value As String)
            SetProperty(_Entrada_Tarde, value)
        End Set
    End Property

    Private _Saida_Tarde As String
    Public Property Saida_Tarde As String
        Get
            Return _Saida_Tarde
        End Get
        Set(value As String)
            SetProperty(_Saida_Tarde, value)
        End Set
    End Property

    Private _Entrada_Noite As String
    Public Property Entrada_Noite As String
        Get
            Return _Entrada_Noite
        End Get
        Set(value As String)
            SetProperty(_Entrada_Noite, value)
        End Set
    End Property

    Private _Saida_Noite As String
    Public Property Saida_Noite As String
        Get
            Return _Saida_Noite
        End Get
        Set(value As String)
            SetProperty(_Saida_Noite, value)
        End Set
    End Property

    Private _Entrada_Extra As String
    Public Property Entrada_Extra As String
        Get
            Return _Entrada_Extra
        End Get
        Set(value As String)
            SetProperty(_Entrada_Extra, value)
        End Set
    End Property

    Private _Saida_Extra As String
    Public Property Saida_Extra As String
        Get
            Return _Saida_Extra
        End Get
        Set(value As String)
            SetProperty(_Saida_Extra, value)
        End Set
    End Property

End Class
