Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Pesquisa.
''' </summary>
Public Class View_Movimento_Pesquisa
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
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

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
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

    Private _Tipo_Operacao As String
    ''' <summary>The kind of the movement's operation (its Operacoes.Tipo).</summary>
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

    Private _Entrada_Saida As String
    ''' <summary>Whether the movement is an entry ("E") or an exit ("S"), as its operation's Entrada_Saida.</summary>
    Public Property Entrada_Saida As String
        Get
            Return _Entrada_Saida
        End Get
        Set(value As String)
            SetProperty(_Entrada_Saida, value)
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

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Operacao As Integer
    Public Property Ordem_Operacao As Integer
        Get
            Return _Ordem_Operacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao, value)
        End Set
    End Property

    Private _Ordem_Vendedor1 As Integer
    Public Property Ordem_Vendedor1 As Integer
        Get
            Return _Ordem_Vendedor1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor1, value)
        End Set
    End Property

    Private _Ordem_Tecnico1 As Integer
    Public Property Ordem_Tecnico1 As Integer
        Get
            Return _Ordem_Tecnico1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tecnico1, value)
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

    Private _Estoque_Efetivado As Boolean
    Public Property Estoque_Efetivado As Boolean
        Get
            Return _Estoque_Efetivado
        End Get
        Set(value As Boolean)
            SetProperty(_Estoque_Efetivado, value)
        End Set
    End Property

    Private _Financeiro_Efetivado As Boolean
    Public Property Financeiro_Efetivado As Boolean
        Get
            Return _Financeiro_Efetivado
        End Get
        Set(value As Boolean)
            SetProperty(_Financeiro_Efetivado, value)
        End Set
    End Property

    Private _Desefetivado As Boolean
    Public Property Desefetivado As Boolean
        Get
            Return _Desefetivado
        End Get
        Set(value As Boolean)
            SetProperty(_Desefetivado, value)
        End Set
    End Property

    Private _Modelo_Nota As String
    Public Property Modelo_Nota As String
        Get
            Return _Modelo_Nota
        End Get
        Set(value As String)
            SetProperty(_Modelo_Nota, value)
        End Set
    End Property

    ''' <summary>
    ''' The search row of a movement written without the movement screens (stock count adjustments, initial stocks, tab
    ''' account closes), as every movement's save keeps it: under the movement's key, with its number, date, branch,
    ''' customer, seller, kind and effected flags.
    ''' </summary>
    Public Shared Function Do_Movimento(Movimento As Movimento) As View_Movimento_Pesquisa
        Return New View_Movimento_Pesquisa With {.Ordem = Movimento.Ordem, .Ordem_Movimento = Movimento.Ordem, .Sequencia = Movimento.Sequencia,
            .Numero = CStr(Movimento.Sequencia), .Data = Movimento.Data, .Ordem_Filial = Movimento.Ordem_Filial, .Entrada_Saida = Movimento.Entrada_Saida,
            .Ordem_Cli_For = Movimento.Ordem_Cli_For, .Ordem_Vendedor1 = Movimento.Ordem_Vendedor1,
            .Tipo = Movimento.Tipo_Operacao, .Tipo_Operacao = Movimento.Tipo_Operacao, .Estoque_Efetivado = Movimento.Efetivado_Estoque.GetValueOrDefault(),
            .Financeiro_Efetivado = Movimento.Efetivado_Financeiro}
    End Function

End Class
