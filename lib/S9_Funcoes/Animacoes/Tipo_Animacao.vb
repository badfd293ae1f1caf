Partial Public Class Animacoes
    ''' <summary>How a hidden screen leaves its host: taken out of the host panel, or only collapsed.</summary>
    Public Enum Tipo_Animacao
        RemoveUsingLayout
        Ocultar
    End Enum
End Class
