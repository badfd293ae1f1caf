''' <summary>
''' A sales order in its report, or one of its items (Produto, Quantidade, Saldo): its number, date, customer,
''' situation (open, delivered, cancelled), the quantity and what is still to deliver, and its value.
''' </summary>
Public Class Linha_Pedido_Venda_Relatorio

    Public Property Pedido As Integer
    Public Property Data As Date?
    Public Property Cliente As String
    Public Property Situacao As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Saldo As Decimal
    Public Property Valor As Decimal

    ''' <summary>The order as the report groups its items: number, date and customer.</summary>
    Public ReadOnly Property Cabecalho_Pedido As String
        Get
            Return Pedido & " - " & If(Data.HasValue, Data.Value.ToString("dd/MM/yyyy"), "") & " - " & Cliente & " (" & Situacao & ")"
        End Get
    End Property

End Class
