Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Resumo_NFSe.
''' </summary>
Public Class View_Movimento_Resumo_NFSe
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

    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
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

    Private _Cli_For_Nome As String
    Public Property Cli_For_Nome As String
        Get
            Return _Cli_For_Nome
        End Get
        Set(value As String)
            SetProperty(_Cli_For_Nome, value)
        End Set
    End Property

    Private _Valor_Servicos As Decimal
    Public Property Valor_Servicos As Decimal
        Get
            Return _Valor_Servicos
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Servicos, value)
        End Set
    End Property

    ''' <summary>The number of the provisional receipt (RPS) sent.</summary>
    Private _Numero_RPS As Integer
    Public Property Numero_RPS As Integer
        Get
            Return _Numero_RPS
        End Get
        Set(value As Integer)
            SetProperty(_Numero_RPS, value)
        End Set
    End Property

    ''' <summary>The number the city gave the NFS-e (empty until authorised).</summary>
    Private _Numero_NFSe As String
    Public Property Numero_NFSe As String
        Get
            Return _Numero_NFSe
        End Get
        Set(value As String)
            SetProperty(_Numero_NFSe, value)
        End Set
    End Property

    Private _Codigo_Verificacao As String
    Public Property Codigo_Verificacao As String
        Get
            Return _Codigo_Verificacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Verificacao, value)
        End Set
    End Property

    ''' <summary>"" not sent, "A" authorised, "C" cancelled, "E" refused with errors.</summary>
    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    ''' <summary>The address of the NFS-e at the city's portal.</summary>
    Private _Link As String
    Public Property Link As String
        Get
            Return _Link
        End Get
        Set(value As String)
            SetProperty(_Link, value)
        End Set
    End Property

    Private _Mensagem_Retorno As String
    Public Property Mensagem_Retorno As String
        Get
            Return _Mensagem_Retorno
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Retorno, value)
        End Set
    End Property

End Class
