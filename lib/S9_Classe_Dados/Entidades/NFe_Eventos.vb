Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Eventos: an event sent to the SEFAZ for the NF-e or NFC-e of a movement (cancellation,
''' correction letter), with the SEFAZ's answer.
''' </summary>
Public Class NFe_Eventos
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

    Private _Chave_NFe As String
    Public Property Chave_NFe As String
        Get
            Return _Chave_NFe
        End Get
        Set(value As String)
            SetProperty(_Chave_NFe, value)
        End Set
    End Property

    Private _Tipo_Evento As Integer
    ''' <summary>Code of the event (110111 cancellation, 110110 correction letter).</summary>
    Public Property Tipo_Evento As Integer
        Get
            Return _Tipo_Evento
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Evento, value)
        End Set
    End Property

    Private _Sequencia_Evento As Integer
    ''' <summary>Number of the event of its type for the note (correction letters count up).</summary>
    Public Property Sequencia_Evento As Integer
        Get
            Return _Sequencia_Evento
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Evento, value)
        End Set
    End Property

    Private _Justificativa As String
    Public Property Justificativa As String
        Get
            Return _Justificativa
        End Get
        Set(value As String)
            SetProperty(_Justificativa, value)
        End Set
    End Property

    Private _Texto As String
    ''' <summary>Text of the correction letter.</summary>
    Public Property Texto As String
        Get
            Return _Texto
        End Get
        Set(value As String)
            SetProperty(_Texto, value)
        End Set
    End Property

    Private _xAmbiente As String
    ''' <summary>Environment the SEFAZ registered the event in.</summary>
    Public Property xAmbiente As String
        Get
            Return _xAmbiente
        End Get
        Set(value As String)
            SetProperty(_xAmbiente, value)
        End Set
    End Property

    Private _Estado_Receptor As String
    ''' <summary>Code of the state body that registered the event.</summary>
    Public Property Estado_Receptor As String
        Get
            Return _Estado_Receptor
        End Get
        Set(value As String)
            SetProperty(_Estado_Receptor, value)
        End Set
    End Property

    Private _xUF As String
    Public Property xUF As String
        Get
            Return _xUF
        End Get
        Set(value As String)
            SetProperty(_xUF, value)
        End Set
    End Property

    Private _Data_Recebimento_Evento As Date?
    Public Property Data_Recebimento_Evento As Date?
        Get
            Return _Data_Recebimento_Evento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Recebimento_Evento, value)
        End Set
    End Property

    Private _Protocolo_Evento As String
    ''' <summary>Protocol of the registered event; empty while it is not registered.</summary>
    Public Property Protocolo_Evento As String
        Get
            Return _Protocolo_Evento
        End Get
        Set(value As String)
            SetProperty(_Protocolo_Evento, value)
        End Set
    End Property

    Private _Codigo_Status As String
    Public Property Codigo_Status As String
        Get
            Return _Codigo_Status
        End Get
        Set(value As String)
            SetProperty(_Codigo_Status, value)
        End Set
    End Property

    Private _Descricao_Status As String
    Public Property Descricao_Status As String
        Get
            Return _Descricao_Status
        End Get
        Set(value As String)
            SetProperty(_Descricao_Status, value)
        End Set
    End Property

    Private _XML As String
    ''' <summary>The event sent (envEvento).</summary>
    Public Property XML As String
        Get
            Return _XML
        End Get
        Set(value As String)
            SetProperty(_XML, value)
        End Set
    End Property

End Class
