''' <summary>The title itself: value, due date, our number, texts and installment.</summary>
Public Class Boleto_Info
    Public Property Valor_Documento As Decimal
    Public Property Nosso_Numero As String = ""
    Public Property Data_Vencimento As Date
    Public Property Data_Documento As Date
    Public Property Numero_Documento As String = ""
    Public Property Quantidade As Integer
    ''' <summary>Text for the payer; vbCrLf separates printed lines.</summary>
    Public Property Demonstrativo As String = ""
    ''' <summary>Instructions to the bank's cashier; vbCrLf separates printed lines.</summary>
    Public Property Instrucoes As String = ""
    Public Property Valor_Acrescimo As Decimal
    Public Property Valor_Desconto As Decimal
    Public Property Valor_Mora_Multa As Decimal
    Public Property Valor_Outras As Decimal
    Public Property Valor_Cobrado As Decimal
    Public Property Parcela_Numero As Integer
    Public Property Parcela_Total As Integer
End Class
