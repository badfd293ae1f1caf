''' <summary>
''' Industry tab of the products screen: the detailed texts of the product printed on the invoice
''' and on the ticket. They describe goods, so they are disabled for a service.
''' </summary>
Public Class IndustryPanel

    Public Sub Habilita_Desabilita_Campos_Servico(Servico As Boolean)
        Nota_Texto_Detalhado.IsEnabled = Not Servico
        Ticket_Texto_Detalhado.IsEnabled = Not Servico
    End Sub

End Class
