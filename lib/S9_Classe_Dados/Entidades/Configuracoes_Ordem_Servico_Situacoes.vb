Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Ordem_Servico_Situacoes.
''' </summary>
Public Class Configuracoes_Ordem_Servico_Situacoes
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

    Private _Concluida As Boolean
    Public Property Concluida As Boolean
        Get
            Return _Concluida
        End Get
        Set(value As Boolean)
            SetProperty(_Concluida, value)
        End Set
    End Property

    Private _Nome_Situacao As String
    Public Property Nome_Situacao As String
        Get
            Return _Nome_Situacao
        End Get
        Set(value As String)
            SetProperty(_Nome_Situacao, value)
        End Set
    End Property

End Class
