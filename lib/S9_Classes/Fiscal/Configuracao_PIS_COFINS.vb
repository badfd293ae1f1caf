''' <summary>How the PIS/COFINS tab shows one part (normal or by substitution) of a tax situation: shown, and whether it must be calculated.</summary>
Public Class Configuracao_PIS_COFINS

    Public Property Exibir_PIS_COFINS As Boolean
    Public Property Obrigar_PIS_COFINS As Boolean

End Class
