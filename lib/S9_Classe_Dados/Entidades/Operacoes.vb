Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Operacoes.
''' </summary>
Public Class Operacoes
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

    Private _CRT_Cli_For As String
    Public Property CRT_Cli_For As String
        Get
            Return _CRT_Cli_For
        End Get
        Set(value As String)
            SetProperty(_CRT_Cli_For, value)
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

    Private _Entrada_Saida As String
    Public Property Entrada_Saida As String
        Get
            Return _Entrada_Saida
        End Get
        Set(value As String)
            SetProperty(_Entrada_Saida, value)
        End Set
    End Property

    Private _Importa_XML As String
    Public Property Importa_XML As String
        Get
            Return _Importa_XML
        End Get
        Set(value As String)
            SetProperty(_Importa_XML, value)
        End Set
    End Property

    Private _Momento_Efetiva_Estoque As Decimal
    Public Property Momento_Efetiva_Estoque As Decimal
        Get
            Return _Momento_Efetiva_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Momento_Efetiva_Estoque, value)
        End Set
    End Property

    Private _Movimenta_Estoque As Decimal
    Public Property Movimenta_Estoque As Decimal
        Get
            Return _Movimenta_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Movimenta_Estoque, value)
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

    Private _Orcamento_Muda_Saldo As Decimal
    Public Property Orcamento_Muda_Saldo As Decimal
        Get
            Return _Orcamento_Muda_Saldo
        End Get
        Set(value As Decimal)
            SetProperty(_Orcamento_Muda_Saldo, value)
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
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

End Class
