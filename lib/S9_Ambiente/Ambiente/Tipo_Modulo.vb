Partial Public Module Ambiente

    Public Enum Tipo_Modulo
        S9_Gestao
    End Enum
End Module
