Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Situacoes_OS.
''' </summary>
Public Class View_Funcionarios_Situacoes_OS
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

    Private _Ordem_Situacao_OS As Integer
    Public Property Ordem_Situacao_OS As Integer
        Get
            Return _Ordem_Situacao_OS
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Situacao_OS, value)
        End Set
    End Property

    Private _Nome_Situacao As String = ""
    ''' <summary>Name of the situation (shown in the list).</summary>
    Public Property Nome_Situacao As String
        Get
            Return _Nome_Situacao
        End Get
        Set(value As String)
            SetProperty(_Nome_Situacao, value)
        End Set
    End Property

End Class
