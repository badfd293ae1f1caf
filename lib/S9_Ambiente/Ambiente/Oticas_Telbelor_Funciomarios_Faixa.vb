Partial Public Module Ambiente

    ''' <summary>
    ''' Range of employee codes reserved to the Oticas_Telbelor installation (Nothing: no range set).
    ''' </summary>
    Public Class Oticas_Telbelor_Funciomarios_Faixa

        Public Shared Property Minima As Integer?
        Public Shared Property Maxima As Integer?

    End Class

End Module
