''' <summary>
''' A product of a consignment (sequence, date, next settlement, customer or supplier) in the consignment report: what
''' was sent (Enviado), what of it came back (Devolvido) and was sold or bought (Vendido), and what is still consigned
''' (Saldo) with its value. The Ordem_* keys join a consignment's product to the settlements of the same party.
''' </summary>
Public Class Linha_Consignacao_Relatorio

    Public Property Ordem_Cli_For As Integer
    Public Property Ordem_Prod_Serv As Integer
    Public Property Ordem_Cor As Integer
    Public Property Ordem_Tamanho As Integer
    Public Property Ordem_Edicao As Integer

    Public Property Sequencia As Integer
    ''' <summary>The key of the consignment's movement.</summary>
    Public Property Ordem_Movimento As Integer
    Public Property Data As Date?
    Public Property Proximo_Acerto As Date?
    Public Property Cli_For As String = ""
    Public Property Codigo As String = ""
    Public Property Produto As String = ""
    Public Property Preco_Unitario As Decimal
    Public Property Enviado As Decimal
    Public Property Devolvido As Decimal
    Public Property Vendido As Decimal
    Public Property Saldo As Decimal

    Public Property Valor_Saldo As Decimal

    ''' <summary>The consignment the product belongs to, as its group heading.</summary>
    Public ReadOnly Property Consignacao As String
        Get
            Return Sequencia & If(Data.HasValue, " de " & Data.Value.ToString("dd/MM/yyyy"), "") & " - " & Cli_For &
                If(Proximo_Acerto.HasValue, " (acerto em " & Proximo_Acerto.Value.ToString("dd/MM/yyyy") & ")", "")
        End Get
    End Property

End Class
