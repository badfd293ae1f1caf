''' <summary>How the IPI tab shows a tax situation (CST) of the IPI: whether the tax is calculated, and whether it must be.</summary>
Public Class Configuracoes_Tela_IPI

    Public Property Codigo As String = ""
    Public Property Configuracao As New Opcoes

    Public Class Opcoes
        ''' <summary>The situation is taxed: the rate and the calculation are shown.</summary>
        Public Property Exibir_IPI As Boolean
        ''' <summary>The tax must be calculated (the calculation cannot be turned off).</summary>
        Public Property Obrigar_IPI As Boolean
    End Class

End Class
