Partial Public Module Ambiente

    ''' <summary>
    ''' Range of employee codes reserved to the LanreTor installation (Nothing: no range set).
    ''' </summary>
    Public Class LanreTor_Funciomarios_Faixa

        Public Shared Property Minima As Integer?
        Public Shared Property Maxima As Integer?

    End Class

End Module
