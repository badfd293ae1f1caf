Imports S9_Classe_Dados

''' <summary>
''' An addressee of the letters and mass e-mails (Classe_Envia_Emails_Impressao_Cartas): a row of the mailing list with
''' the customer/supplier it was selected from (Nothing when it has none), or the one address typed on the screen.
''' </summary>
Public Class Mala_Direta_Detalhe

    Public Property Mala_Direta As View_Mala_Direta_Manutencao
    Public Property Cliente As Cli_For

    ''' <summary>The addressee's e-mail (the mailing row's).</summary>
    Public ReadOnly Property Email As String
        Get
            Return If(If(Mala_Direta Is Nothing, Nothing, Mala_Direta.Email), "").Trim()
        End Get
    End Property

End Class
