Imports JaltaRio_Classe_Dados

''' <summary>
''' One entry of the activity log (Util.Log).
''' </summary>
Public Class Log_Geral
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

    Private _Data_Hora As Date
    Public Property Data_Hora As Date
        Get
            Return _Data_Hora
        End Get
        Set(value As Date)
            SetProperty(_Data_Hora, value)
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Computador As String
    Public Property Computador As String
        Get
            Return _Computador
        End Get
        Set(value As String)
            SetProperty(_Computador, value)
        End Set
    End Property

    Private _Modulo As String
    Public Property Modulo As String
        Get
            Return _Modulo
        End Get
        Set(value As String)
            SetProperty(_Modulo, value)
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

    Private _Acao As String
    Public Property Acao As String
        Get
            Return _Acao
        End Get
        Set(value As String)
            SetProperty(_Acao, value)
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

End Class
