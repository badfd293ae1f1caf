Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contas_Consumo.
''' </summary>
Public Class Contas_Consumo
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

    Private _Data_Emissao As Date?
    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    Private _NF_Numero As String
    Public Property NF_Numero As String
        Get
            Return _NF_Numero
        End Get
        Set(value As String)
            SetProperty(_NF_Numero, value)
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

    ''' <summary>The supplier of the bill (the utility company).</summary>
    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    ''' <summary>The kind of consumption (energy, water, gas, telephone, communication ...).</summary>
    Private _Tipo_Consumo As String
    Public Property Tipo_Consumo As String
        Get
            Return _Tipo_Consumo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Consumo, value)
        End Set
    End Property

    ''' <summary>The class of consumption of the bill.</summary>
    Private _Classe_Documento As String
    Public Property Classe_Documento As String
        Get
            Return _Classe_Documento
        End Get
        Set(value As String)
            SetProperty(_Classe_Documento, value)
        End Set
    End Property

    Private _Situacao_Documento As String
    Public Property Situacao_Documento As String
        Get
            Return _Situacao_Documento
        End Get
        Set(value As String)
            SetProperty(_Situacao_Documento, value)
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

    Private _Sub_Serie As String
    Public Property Sub_Serie As String
        Get
            Return _Sub_Serie
        End Get
        Set(value As String)
            SetProperty(_Sub_Serie, value)
        End Set
    End Property

    Private _Data_Entrada As Date?
    Public Property Data_Entrada As Date?
        Get
            Return _Data_Entrada
        End Get
        Set(value As Date?)
            SetProperty(_Data_Entrada, value)
        End Set
    End Property

    Private _Tipo_Ligacao As String
    Public Property Tipo_Ligacao As String
        Get
            Return _Tipo_Ligacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Ligacao, value)
        End Set
    End Property

    Private _Grupo_Tensao As String
    Public Property Grupo_Tensao As String
        Get
            Return _Grupo_Tensao
        End Get
        Set(value As String)
            SetProperty(_Grupo_Tensao, value)
        End Set
    End Property

    Private _Tipo_Assinatura As String
    Public Property Tipo_Assinatura As String
        Get
            Return _Tipo_Assinatura
        End Get
        Set(value As String)
            SetProperty(_Tipo_Assinatura, value)
        End Set
    End Property

    ''' <summary>The total of the bill.</summary>
    Private _Valor_Nota As Decimal
    Public Property Valor_Nota As Decimal
        Get
            Return _Valor_Nota
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Nota, value)
        End Set
    End Property

    ''' <summary>The value of what was consumed.</summary>
    Private _Valor_Consumido As Decimal
    Public Property Valor_Consumido As Decimal
        Get
            Return _Valor_Consumido
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Consumido, value)
        End Set
    End Property

    Private _Informacao_Complementar As String
    Public Property Informacao_Complementar As String
        Get
            Return _Informacao_Complementar
        End Get
        Set(value As String)
            SetProperty(_Informacao_Complementar, value)
        End Set
    End Property

End Class
