Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Cli_For_Movimento.
''' </summary>
Public Class View_Cli_For_Movimento
    Inherits View_Cli_For_MovimentoBase

    Private _Bloqueado As Boolean
    Public Property Bloqueado As Boolean
        Get
            Return _Bloqueado
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado, value)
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

    Private _Ordem_Operacao_Padrao_Entrada As Integer
    Public Property Ordem_Operacao_Padrao_Entrada As Integer
        Get
            Return _Ordem_Operacao_Padrao_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Padrao_Entrada, value)
        End Set
    End Property

    Private _Ordem_Operacao_Padrao_Saida As Integer
    Public Property Ordem_Operacao_Padrao_Saida As Integer
        Get
            Return _Ordem_Operacao_Padrao_Saida
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Padrao_Saida, value)
        End Set
    End Property

    Private _Regime_Tributario As String
    Public Property Regime_Tributario As String
        Get
            Return _Regime_Tributario
        End Get
        Set(value As String)
            SetProperty(_Regime_Tributario, value)
        End Set
    End Property

    Private _Somente_Filial As Boolean
    Public Property Somente_Filial As Boolean
        Get
            Return _Somente_Filial
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Filial, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>
    ''' A customer's register row read as the movement's customer row (the fields both have), as the
    ''' movement screens hand the customer of one movement to another.
    ''' </summary>
    Public Shared Widening Operator CType(Cli_For As Cli_For) As View_Cli_For_Movimento
        If Cli_For Is Nothing Then Return Nothing
        Dim Linha As New View_Cli_For_Movimento
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Cli_For, Linha, Nothing, Nothing, True)
        Return Linha
    End Operator

End Class
