''' <summary>
''' An item moved under an operation: the operation (its name, its kind and whether it is an entry or an exit), the
''' movement's date, sequence and customer or supplier, the product, the quantity and the value.
''' </summary>
Public Class Linha_Movimentacao_Por_Operacao

    Public Property Operacao As String
    Public Property Tipo As String
    Public Property Tipo_Operacao As String
    Public Property Data As Date?
    Public Property Sequencia As Integer
    Public Property Cli_For As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal

End Class
