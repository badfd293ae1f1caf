''' <summary>
''' Layout of the letters to the customers in arrears: one page per customer with the customer, the letter's text, the
''' accounts overdue and their total.
''' </summary>
Public Class Relatorio_Carta_Cliente_Atraso
    Inherits Modelo_Relatorio

    Public ReadOnly Property Cliente As New Campo_Relatorio("", "", "Cliente")
    Public ReadOnly Property Carta As New Campo_Relatorio("", "", "Carta")
    Public ReadOnly Property Contas As New Campo_Relatorio("Contas em atraso", "", "Contas")
    Public ReadOnly Property Total As New Campo_Relatorio("Total", "N2", "Total")

    Public Sub New()
        MyBase.New("Carta para Cliente em Atraso")
        Quebrar_Pagina = True
    End Sub

End Class
