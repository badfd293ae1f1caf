Imports JaltaRio_Classe_Dados

''' <summary>Row of the table Configuracao_SAT: the SAT device of a branch (maker, serial number, activation code).</summary>
Public Class Configuracao_SAT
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

    Private _Fabricante As String
    Public Property Fabricante As String
        Get
            Return _Fabricante
        End Get
        Set(value As String)
            SetProperty(_Fabricante, value)
        End Set
    End Property

    Private _Serie As String
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

    Private _Codigo_Ativacao As String
    Public Property Codigo_Ativacao As String
        Get
            Return _Codigo_Ativacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Ativacao, value)
        End Set
    End Property

End Class
