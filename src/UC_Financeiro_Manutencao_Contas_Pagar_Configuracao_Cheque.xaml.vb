''' <summary>
''' Code-behind for its XAML view, adding no members or handlers.
''' </summary>
Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Cheque
End Class
