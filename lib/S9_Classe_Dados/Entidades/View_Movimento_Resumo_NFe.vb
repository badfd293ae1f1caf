Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Resumo_NFe.
''' </summary>
Public Class View_Movimento_Resumo_NFe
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

    ''' <summary>The movement's sequence number.</summary>
    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    ''' <summary>"S" for notes of exits, "E" for those of entries.</summary>
    Private _Tipo_Movimento As String
    Public Property Tipo_Movimento As String
        Get
            Return _Tipo_Movimento
        End Get
        Set(value As String)
            SetProperty(_Tipo_Movimento, value)
        End Set
    End Property

    ''' <summary>"55" (NF-e) or "65" (NFC-e).</summary>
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

    Private _Numero As Integer
    Public Property Numero As Integer
        Get
            Return _Numero
        End Get
        Set(value As Integer)
            SetProperty(_Numero, value)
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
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

    Private _Nome_Cli_For As String
    Public Property Nome_Cli_For As String
        Get
            Return _Nome_Cli_For
        End Get
        Set(value As String)
            SetProperty(_Nome_Cli_For, value)
        End Set
    End Property

    ''' <summary>The customer's name under the name the e-mail panels read (Nome_Cli_For; not a column).</summary>
    Public ReadOnly Property Cli_For_Nome As String
        Get
            Return _Nome_Cli_For
        End Get
    End Property

    Private _Valor_Total As Decimal
    Public Property Valor_Total As Decimal
        Get
            Return _Valor_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Total, value)
        End Set
    End Property

    ''' <summary>The 44-digit access key of the note.</summary>
    Private _Chave_Acesso As String
    Public Property Chave_Acesso As String
        Get
            Return _Chave_Acesso
        End Get
        Set(value As String)
            SetProperty(_Chave_Acesso, value)
        End Set
    End Property

    ''' <summary>"" not sent, "A" authorised, "D" denied, "C" cancelled, "X" exported to an external program, "E" refused with errors.</summary>
    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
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

    Private _Protocolo_Denegado As String
    Public Property Protocolo_Denegado As String
        Get
            Return _Protocolo_Denegado
        End Get
        Set(value As String)
            SetProperty(_Protocolo_Denegado, value)
        End Set
    End Property

    Private _Protocolo_Cancelamento As String
    Public Property Protocolo_Cancelamento As String
        Get
            Return _Protocolo_Cancelamento
        End Get
        Set(value As String)
            SetProperty(_Protocolo_Cancelamento, value)
        End Set
    End Property

    ''' <summary>The last answer of the SEFAZ (or of the sending) for the note.</summary>
    Private _Mensagem_Retorno As String
    Public Property Mensagem_Retorno As String
        Get
            Return _Mensagem_Retorno
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Retorno, value)
        End Set
    End Property

    ''' <summary>The note as sent (or, once authorised, with its protocol: nfeProc).</summary>
    Private _XML_NFe As String
    Public Property XML_NFe As String
        Get
            Return _XML_NFe
        End Get
        Set(value As String)
            SetProperty(_XML_NFe, value)
        End Set
    End Property

    ''' <summary>The cancellation event with its protocol.</summary>
    Private _XML_Cancelamento As String
    Public Property XML_Cancelamento As String
        Get
            Return _XML_Cancelamento
        End Get
        Set(value As String)
            SetProperty(_XML_Cancelamento, value)
        End Set
    End Property

    ''' <summary>The note as the movement's authorised fiscal document: its Ordem once authorised, Nothing before (not stored).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property Ordem_Documentos_Fiscais As Integer?
        Get
            If Ordem = 0 OrElse String.IsNullOrEmpty(Protocolo_Autorizacao) Then Return Nothing
            Return Ordem
        End Get
    End Property

    ''' <summary>The screen marked the note to show its DANFE (not stored).</summary>
    Private _Marcada_Visualizacao As Boolean
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Marcada_Visualizacao As Boolean
        Get
            Return _Marcada_Visualizacao
        End Get
        Set(value As Boolean)
            SetProperty(_Marcada_Visualizacao, value)
        End Set
    End Property

    Private _Denegado_Cancelado As String
    Public Property Denegado_Cancelado As String
        Get
            Return _Denegado_Cancelado
        End Get
        Set(value As String)
            SetProperty(_Denegado_Cancelado, value)
        End Set
    End Property

End Class
