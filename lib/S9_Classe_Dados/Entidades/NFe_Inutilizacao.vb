Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Inutilizacao: a range of NF-e / NFC-e numbers of a series voided at the SEFAZ (with the
''' request sent and the protocol of the voiding).
''' </summary>
Public Class NFe_Inutilizacao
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    ''' <summary>"55" or "65".</summary>
    Private _Modelo As String
    Public Property Modelo As String
        Get
            Return _Modelo
        End Get
        Set(value As String)
            SetProperty(_Modelo, value)
        End Set
    End Property

    Private _Serie As Integer
    Public Property Serie As Integer
        Get
            Return _Serie
        End Get
        Set(value As Integer)
            SetProperty(_Serie, value)
        End Set
    End Property

    ''' <summary>Two-digit year of the numbers.</summary>
    Private _Ano As Integer
    Public Property Ano As Integer
        Get
            Return _Ano
        End Get
        Set(value As Integer)
            SetProperty(_Ano, value)
        End Set
    End Property

    Private _Numero_Inicial As Integer
    Public Property Numero_Inicial As Integer
        Get
            Return _Numero_Inicial
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Inicial, value)
        End Set
    End Property

    Private _Numero_Final As Integer
    Public Property Numero_Final As Integer
        Get
            Return _Numero_Final
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Final, value)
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

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Protocolo As String
    Public Property Protocolo As String
        Get
            Return _Protocolo
        End Get
        Set(value As String)
            SetProperty(_Protocolo, value)
        End Set
    End Property

    ''' <summary>The request (inutNFe) as sent.</summary>
    Private _XML As String
    Public Property XML As String
        Get
            Return _XML
        End Get
        Set(value As String)
            SetProperty(_XML, value)
        End Set
    End Property

End Class
