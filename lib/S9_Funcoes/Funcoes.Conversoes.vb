Partial Public Module Funcoes

    ''' <summary>The value as an unsigned 32-bit number (blank or not numeric: 0).</summary>
    Public Function CU_32(Valor As Object) As UInteger
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return 0UI
        Return CUInt(Valor)
    End Function

End Module
