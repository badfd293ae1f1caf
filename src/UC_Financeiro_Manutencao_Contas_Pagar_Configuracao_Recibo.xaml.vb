''' <summary>
''' Code-behind holds no logic; the combo box is declared only in XAML.
''' </summary>
Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Recibo

End Class
