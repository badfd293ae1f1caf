''' <summary>How the fiscal printer tab of a tax class shows a tax situation: whether its rate is asked.</summary>
Public Class Configuracoes_Tela_Imp_Fiscal

    Public Property Configuracao As New Opcoes

    Public Class Opcoes
        ''' <summary>The situation is taxed at a rate the printer must know (the rate field is shown).</summary>
        Public Property Exibir_Percentual As Boolean
    End Class

End Class
