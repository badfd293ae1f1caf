''' <summary>
''' The code-behind is empty, and the whole screen is defined in XAML: the fiscal pages of the sale screens' settings
''' (general, prints, promissory note), opened from their Fiscal menu (Tela_Saidas_Configuracoes).
''' </summary>
Public Class Tela_Configuracoes_Fiscal
End Class
