Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Contas_Detalhes.
''' </summary>
Public Class View_Financeiro_Contas_Detalhes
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

    Private _Cidade_Cli_For_Cob As String
    Public Property Cidade_Cli_For_Cob As String
        Get
            Return _Cidade_Cli_For_Cob
        End Get
        Set(value As String)
            SetProperty(_Cidade_Cli_For_Cob, value)
        End Set
    End Property

    Private _Ordem_Lancamento_Bancario As Integer
    Public Property Ordem_Lancamento_Bancario As Integer
        Get
            Return _Ordem_Lancamento_Bancario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Lancamento_Bancario, value)
        End Set
    End Property

    Private _Ordem_Pai As Integer
    Public Property Ordem_Pai As Integer
        Get
            Return _Ordem_Pai
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pai, value)
        End Set
    End Property

    Private _Ordem_Renegociado_Agrupado As Integer
    Public Property Ordem_Renegociado_Agrupado As Integer
        Get
            Return _Ordem_Renegociado_Agrupado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Renegociado_Agrupado, value)
        End Set
    End Property

End Class
