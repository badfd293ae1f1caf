''' <summary>
''' An item of a sale or entry in the report by CFOP (its movement's date, note and situations with it), or the items
''' of a CFOP, or of a movement in a CFOP, totalled.
''' </summary>
Public Class Linha_Movimentos_CFOP

    Public Property CFOP As String
    Public Property Nome_CFOP As String
    ''' <summary>The CFOP the note of the item carries (CFOP_NF), when it has one.</summary>
    Public Property CFOP_Nota As String
    Public Property Nome_CFOP_Nota As String
    Public Property Ordem_Movimento As Integer
    Public Property Sequencia As Integer
    ''' <summary>The movement's date, the date of its note and the one the report takes (Data_Movimento or Data_Nota).</summary>
    Public Property Data_Movimento As Date?
    Public Property Data_Nota As Date?
    Public Property Data As Date?
    Public Property Cli_For As String
    Public Property Codigo As String
    Public Property Produto As String
    Public Property Quantidade As Decimal
    Public Property Valor As Decimal
    ''' <summary>Em_Aberto (no note), Fechada or Cancelada.</summary>
    Public Property Situacao_Nota As String
    Public Property Estoque_Efetivado As Boolean
    Public Property Financeiro_Efetivado As Boolean

End Class
