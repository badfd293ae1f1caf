Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracao_Impressoras: the printers one computer (its name and network address) uses for each
''' kind of printing.
''' </summary>
Public Class Configuracao_Impressoras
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

    Private _Nome_Computador As String
    Public Property Nome_Computador As String
        Get
            Return _Nome_Computador
        End Get
        Set(value As String)
            SetProperty(_Nome_Computador, value)
        End Set
    End Property

    Private _MAC As String
    Public Property MAC As String
        Get
            Return _MAC
        End Get
        Set(value As String)
            SetProperty(_MAC, value)
        End Set
    End Property

    ''' <summary>The printer of the tickets of sales and quotations.</summary>
    Private _Impressora_Ticket_Orcamento As String
    Public Property Impressora_Ticket_Orcamento As String
        Get
            Return _Impressora_Ticket_Orcamento
        End Get
        Set(value As String)
            SetProperty(_Impressora_Ticket_Orcamento, value)
        End Set
    End Property

    ''' <summary>The printer of the copy of the ticket (Corporate edition).</summary>
    Private _Impressora_Ticket_Copia As String
    Public Property Impressora_Ticket_Copia As String
        Get
            Return _Impressora_Ticket_Copia
        End Get
        Set(value As String)
            SetProperty(_Impressora_Ticket_Copia, value)
        End Set
    End Property

    ''' <summary>The printer of the card receipts.</summary>
    Private _Impressora_TEF As String
    Public Property Impressora_TEF As String
        Get
            Return _Impressora_TEF
        End Get
        Set(value As String)
            SetProperty(_Impressora_TEF, value)
        End Set
    End Property

End Class
