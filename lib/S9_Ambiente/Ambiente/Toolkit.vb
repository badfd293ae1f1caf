Partial Public Module Ambiente

    ''' <summary>
    ''' State shared by the financial screens.
    ''' </summary>
    Public Class Toolkit

        ''' <summary>
        ''' True while the password given on the financial tab is still valid, so it is not asked
        ''' again.
        ''' </summary>
        Public Shared Property Senha_Esta_Bloqueada_Tempo_Aba_Financeiro As Boolean

    End Class

End Module
