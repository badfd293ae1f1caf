''' <summary>
''' A line of the future cash flow: a day, with what falls due to receive and to pay, the approximate sales and the
''' balance at its end; or, under its day (Contas), an account of that day, or its approximate sales, with the balance
''' after it.
''' </summary>
Public Class Linha_Fluxo_Caixa

    Public Property Data As Date
    Public ReadOnly Property Dia As String
        Get
            Return Data.ToString("dd/MM/yyyy")
        End Get
    End Property
    Public Property Tipo As String
    Public Property Cli_For As String
    Public Property Descricao As String
    Public Property Receber As Decimal
    Public Property Pagar As Decimal
    Public Property Vendas As Decimal
    Public Property Saldo As Decimal

    ''' <summary>The lines of the day's accounts and sales (a day's line only).</summary>
    Public Property Contas As New List(Of Linha_Fluxo_Caixa)

End Class
