Partial Public Module Ambiente

    ''' <summary>
    ''' Edition and feature switches. They come from the licence data read at start and are never
    ''' on by default.
    ''' </summary>
    Public Class Seguranca

        Public Shared Property Habilita_Corporate As Boolean
        Public Shared Property Habilita_Corporate_Plus As Boolean
        Public Shared Property Usa_Simples_Nac As Boolean
        Public Shared Property Usa_SPC As Boolean

    End Class

End Module
