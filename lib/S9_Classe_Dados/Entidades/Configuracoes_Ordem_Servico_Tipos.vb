Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Ordem_Servico_Tipos.
''' </summary>
Public Class Configuracoes_Ordem_Servico_Tipos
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

    Private _Nome_Tipo As String
    Public Property Nome_Tipo As String
        Get
            Return _Nome_Tipo
        End Get
        Set(value As String)
            SetProperty(_Nome_Tipo, value)
        End Set
    End Property

    Private _Focus As String
    Public Property Focus As String
        Get
            Return _Focus
        End Get
        Set(value As String)
            SetProperty(_Focus, value)
        End Set
    End Property

    Private _Mensagem_Erro As String
    Public Property Mensagem_Erro As String
        Get
            Return _Mensagem_Erro
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Erro, value)
        End Set
    End Property

End Class
