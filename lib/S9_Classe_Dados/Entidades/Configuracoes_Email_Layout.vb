Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Email_Layout.
''' </summary>
Public Class Configuracoes_Email_Layout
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

    Private _Assunto As String
    Public Property Assunto As String
        Get
            Return _Assunto
        End Get
        Set(value As String)
            SetProperty(_Assunto, value)
        End Set
    End Property

    Private _Codigo_Configuracao As String
    Public Property Codigo_Configuracao As String
        Get
            Return _Codigo_Configuracao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Configuracao, value)
        End Set
    End Property

    Private _Controle_Email As String
    Public Property Controle_Email As String
        Get
            Return _Controle_Email
        End Get
        Set(value As String)
            SetProperty(_Controle_Email, value)
        End Set
    End Property

    Private _Nome_Configuracao As String
    Public Property Nome_Configuracao As String
        Get
            Return _Nome_Configuracao
        End Get
        Set(value As String)
            SetProperty(_Nome_Configuracao, value)
        End Set
    End Property

End Class
