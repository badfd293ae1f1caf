Partial Public Module Ambiente

    ''' <summary>
    ''' Settings of the fiscal (front-of-store) mode.
    ''' </summary>
    Partial Public Class Fiscal

    End Class

End Module
