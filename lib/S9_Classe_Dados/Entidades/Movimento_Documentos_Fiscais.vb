Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Documentos_Fiscais.
''' </summary>
Public Class Movimento_Documentos_Fiscais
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

    Private _Descricao_Modelo_Fiscal As String
    Public Property Descricao_Modelo_Fiscal As String
        Get
            Return _Descricao_Modelo_Fiscal
        End Get
        Set(value As String)
            SetProperty(_Descricao_Modelo_Fiscal, value)
        End Set
    End Property

    Private _Exportada As Boolean
    Public Property Exportada As Boolean
        Get
            Return _Exportada
        End Get
        Set(value As Boolean)
            SetProperty(_Exportada, value)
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

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Protocolo_Autorizacao As String
    Public Property Protocolo_Autorizacao As String
        Get
            Return _Protocolo_Autorizacao
        End Get
        Set(value As String)
            SetProperty(_Protocolo_Autorizacao, value)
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

    Private _Tipo_Documento As String
    Public Property Tipo_Documento As String
        Get
            Return _Tipo_Documento
        End Get
        Set(value As String)
            SetProperty(_Tipo_Documento, value)
        End Set
    End Property

    Private _Protocolo_Denegado As String
    Public Property Protocolo_Denegado As String
        Get
            Return _Protocolo_Denegado
        End Get
        Set(value As String)
            SetProperty(_Protocolo_Denegado, value)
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

    Private _Chave_Acesso As String
    Public Property Chave_Acesso As String
        Get
            Return _Chave_Acesso
        End Get
        Set(value As String)
            SetProperty(_Chave_Acesso, value)
        End Set
    End Property

    Private _XML_Autorizacao As String
    Public Property XML_Autorizacao As String
        Get
            Return _XML_Autorizacao
        End Get
        Set(value As String)
            SetProperty(_XML_Autorizacao, value)
        End Set
    End Property

    ' The cancellation of a CF-e as the SAT returned it.
    Private _XML_Cancelamento As String
    Public Property XML_Cancelamento As String
        Get
            Return _XML_Cancelamento
        End Get
        Set(value As String)
            SetProperty(_XML_Cancelamento, value)
        End Set
    End Property

    ''' <summary>The document (a fiscal coupon) was cancelled.</summary>
    Private _Documento_Cancelado As Boolean
    Public Property Documento_Cancelado As Boolean
        Get
            Return _Documento_Cancelado
        End Get
        Set(value As Boolean)
            SetProperty(_Documento_Cancelado, value)
        End Set
    End Property

    Private _SubSerie As String
    Public Property SubSerie As String
        Get
            Return _SubSerie
        End Get
        Set(value As String)
            SetProperty(_SubSerie, value)
        End Set
    End Property

    ''' <summary>The fiscal model of the document (Modelo with Descricao_Modelo_Fiscal).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property Movimento_Documento_Fiscal_Modelo As Modelo_Documento_Fiscal
        Get
            Return New Modelo_Documento_Fiscal(Modelo, Descricao_Modelo_Fiscal)
        End Get
    End Property

End Class
