Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Documentos_Fiscais_Referenciados_V103: a fiscal document referenced by the note of
''' a movement (an NF-e or CT-e by its key, a paper or producer note, a fiscal printer coupon).
''' </summary>
Public Class View_Movimento_Documentos_Fiscais_Referenciados_V103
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
    ''' <summary>The movement that references the document.</summary>
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Tipo_Nota As String
    ''' <summary>Kind of the referenced document (NFe, NF, NFP, CTe, ECF).</summary>
    Public Property Tipo_Nota As String
        Get
            Return _Tipo_Nota
        End Get
        Set(value As String)
            SetProperty(_Tipo_Nota, value)
        End Set
    End Property

    Private _Tipo_Documento As String
    ''' <summary>Whether the referenced document is an entry (E) or an exit (S).</summary>
    Public Property Tipo_Documento As String
        Get
            Return _Tipo_Documento
        End Get
        Set(value As String)
            SetProperty(_Tipo_Documento, value)
        End Set
    End Property

    Private _Chave_Acesso As String
    Public Property Chave_Acesso As String
        Get
            Return _Chave_Acesso
        End Get
        Set(value As String)
            SetProperty(_Chave_Acesso, value)
        End Set
    End Property

    Private _Modelo As String
    Public Property Modelo As String
        Get
            Return _Modelo
        End Get
        Set(value As String)
            SetProperty(_Modelo, value)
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

    Private _Numero_Documento As Integer
    Public Property Numero_Documento As Integer
        Get
            Return _Numero_Documento
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Documento, value)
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

    Private _Ordem_Fornecedor As Integer
    ''' <summary>The issuer of a referenced paper or producer note.</summary>
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Ordem_ECF As Integer
    ''' <summary>Number of the fiscal printer of a referenced coupon.</summary>
    Public Property Ordem_ECF As Integer
        Get
            Return _Ordem_ECF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_ECF, value)
        End Set
    End Property

    Private _Sequencial_ECF As Integer
    ''' <summary>Operation counter (COO) of a referenced coupon.</summary>
    Public Property Sequencial_ECF As Integer
        Get
            Return _Sequencial_ECF
        End Get
        Set(value As Integer)
            SetProperty(_Sequencial_ECF, value)
        End Set
    End Property

End Class
