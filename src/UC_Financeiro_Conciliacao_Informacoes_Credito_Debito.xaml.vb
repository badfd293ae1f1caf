''' <summary>
''' Name must match the XAML x:Class so both halves merge.
''' </summary>
Public Class UC_Financeiro_Conciliacao_Informacoes_Credito_Debito
End Class
