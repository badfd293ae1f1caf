Imports JaltaRio_Classe_Dados

''' <summary>
''' The choices of the letters and mass e-mails finish panel: letters printed or e-mails sent, to the mailing list
''' selected or to one address, the e-mail's subject, server settings and attachment, and the pauses the sending
''' makes (after each e-mail, or after each group of e-mails).
''' </summary>
Public Class Classe_Envia_Emails_Impressao_Cartas_Filtros
    Inherits BindableBase

    Private _Tipo_Envio As Integer
    ''' <summary>The code of Tipo_Envio_Email_Carta (Carta: the letters are printed; Email: they are e-mailed).</summary>
    Public Property Tipo_Envio As Integer
        Get
            Return _Tipo_Envio
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Envio, value)
        End Set
    End Property

    ''' <summary>The e-mail goes only to Endereco (else to the mailing list selected).</summary>
    Public Property Enviar_Endereco As Boolean
    Public Property Endereco As String = ""

    Public Property Assunto As String = ""

    ''' <summary>The e-mail server settings sent through (0: the first registered).</summary>
    Public Property Ordem_Configuracao_Email As Integer

    Private _Email_Anexo As String = ""
    ''' <summary>The file attached to every e-mail (empty: none).</summary>
    Public Property Email_Anexo As String
        Get
            Return _Email_Anexo
        End Get
        Set(value As String)
            SetProperty(_Email_Anexo, value)
        End Set
    End Property

    ''' <summary>The pauses of the sending: Tipo_Pausa 0 none, 1 after each e-mail, 2 after each group of Emails_Por_Grupo.</summary>
    Public Property Tipo_Pausa As Integer
    Public Property Segundos_Entre_Emails As Integer
    Public Property Emails_Por_Grupo As Integer
    Public Property Segundos_Entre_Grupos As Integer

    ''' <summary>The seconds the sending waits after its e-mail number Enviados (counted from 1).</summary>
    Public Function Pausa_Depois(Enviados As Integer) As Integer
        Select Case Tipo_Pausa
            Case 1 : Return Segundos_Entre_Emails
            Case 2 : Return If(Emails_Por_Grupo > 0 AndAlso Enviados Mod Emails_Por_Grupo = 0, Segundos_Entre_Grupos, 0)
        End Select
        Return 0
    End Function

End Class
