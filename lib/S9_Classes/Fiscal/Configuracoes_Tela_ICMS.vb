''' <summary>
''' How the ICMS tab shows a tax situation: Codigo is the CST or CSOSN chosen, CST the situation of the normal
''' regime it stands for (a CSOSN 500 is a "60", the ICMS charged before by substitution).
''' </summary>
Public Class Configuracoes_Tela_ICMS

    Public Property Codigo As String = ""
    Public Property CST As String = ""
    Public Property Configuracao_Normal As New Configuracao_ICMS
    Public Property Configuracao_Substituicao As New Configuracao_ICMS

End Class
