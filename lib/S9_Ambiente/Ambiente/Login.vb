Partial Public Module Ambiente

    ''' <summary>
    ''' STAND-IN for the company login of the program's other edition, which this program does not hold: there is
    ''' no such login here (Nothing).
    ''' </summary>
    Public ReadOnly Property Login As Object = Nothing

End Module
