''' <summary>How the PIS/COFINS tab shows a tax situation (CST): its normal part and its part by substitution.</summary>
Public Class Configuracoes_Tela_PIS_COFINS

    Public Property Codigo As String = ""
    Public Property Configuracao_Normal As New Configuracao_PIS_COFINS
    Public Property Configuracao_Substituicao As New Configuracao_PIS_COFINS

End Class
