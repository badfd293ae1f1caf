''' <summary>
''' Summary panel of a movement screen (one of the three panels of its left space): the totals of
''' the movement bound to it (products, services, discounts, surcharges and the final total).
''' </summary>
Public Class UC_Movimento_Detalhes_Resumo

    Public Sub New(Tela_Pai As FrameworkElement)

        InitializeComponent()

    End Sub

End Class
