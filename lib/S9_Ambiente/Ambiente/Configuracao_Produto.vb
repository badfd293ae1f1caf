Partial Public Module Ambiente

    ''' <summary>
    ''' Product settings of the company: which of the three free search fields are used and their
    ''' labels, and whether the advanced report is used.
    ''' </summary>
    Public Class Configuracao_Produto

        Public Shared Property USAR_PESQUISA1 As Boolean
        Public Shared Property USAR_PESQUISA2 As Boolean
        Public Shared Property USAR_PESQUISA3 As Boolean

        Public Shared Property PESQUISA_1 As String = "Pesquisa 1"
        Public Shared Property PESQUISA_2 As String = "Pesquisa 2"
        Public Shared Property PESQUISA_3 As String = "Pesquisa 3"

        Public Shared Property USAR_RELATORIO_AVANCADO As Boolean

    End Class

End Module
