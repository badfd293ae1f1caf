''' <summary>A line of the employees' vouchers report.</summary>
Public Class Linha_Vale_Funcionario
    Public Property Funcionario As String
    Public Property Descricao As String
    Public Property Data_Lancamento As Date?
    Public Property Data_Vencimento As Date?
    Public Property Data_Baixa As Date?
    Public Property Descricao_Baixa As String
    Public Property Valor As Decimal
End Class
