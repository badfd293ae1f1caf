''' <summary>
''' Layout of the letters to the tab account customers: one page per customer with the customer, the letter's text, the
''' purchases still open and the balance.
''' </summary>
Public Class Relatorio_Carta_Cliente_Conta_Caderno
    Inherits Modelo_Relatorio

    Public ReadOnly Property Cliente As New Campo_Relatorio("", "", "Cliente")
    Public ReadOnly Property Carta As New Campo_Relatorio("", "", "Carta")
    Public ReadOnly Property Contas As New Campo_Relatorio("Compras em aberto", "", "Contas")
    Public ReadOnly Property Total As New Campo_Relatorio("Saldo", "N2", "Total")

    Public Sub New()
        MyBase.New("Carta para Cliente com Conta")
        Quebrar_Pagina = True
    End Sub

End Class
