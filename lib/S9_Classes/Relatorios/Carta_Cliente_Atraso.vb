''' <summary>The letter to a customer in arrears: the customer, the text of the letter, the accounts overdue (one a line) and their total.</summary>
Public Class Carta_Cliente_Atraso

    Public Property Cliente As String
    Public Property Carta As String
    Public Property Contas As String
    Public Property Total As Decimal
    ''' <summary>The customer's e-mail the letter is sent to, when it is sent.</summary>
    Public Property Email As String

End Class
