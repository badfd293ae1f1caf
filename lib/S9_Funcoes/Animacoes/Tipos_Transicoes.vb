Partial Public Class Animacoes
    ''' <summary>Transition used when a screen is shown: a fade, or none (shown at once).</summary>
    Public Enum Tipos_Transicoes
        Fade
        Nenhum
    End Enum
End Class
