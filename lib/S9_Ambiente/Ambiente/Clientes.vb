Partial Public Module Ambiente

    Public Enum Clientes
        LanreTor_S
        Oticas_Telbelor_S
        WelvaZo
    End Enum
End Module
