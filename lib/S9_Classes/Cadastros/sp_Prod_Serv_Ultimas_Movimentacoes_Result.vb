''' <summary>
''' A movement of a product, as the last movements of the product register list it: the movement (Ordem), its date and
''' sequence, entry or exit (Entrada_Saida), the kind of its operation (Tipo_Operacao) and the operation's name, the
''' item's colour and size, the quantity moved and the product's stock after it (Estoque_Final).
''' </summary>
Public Class sp_Prod_Serv_Ultimas_Movimentacoes_Result
    Public Property Ordem As Integer
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Entrada_Saida As String
    Public Property Tipo_Operacao As String
    Public Property Nome_Operacao As String
    Public Property Ordem_Cor As Integer
    Public Property Ordem_Tamanho As Integer
    Public Property Qtde_Movimentada As Decimal
    Public Property Estoque_Final As Decimal
End Class
