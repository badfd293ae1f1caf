Partial Public Module Ambiente

    ''' <summary>
    ''' Movement settings.
    ''' </summary>
    Public Class Movimento

        ''' <summary>
        ''' Tipo codes of the internal operations (stock moves that are not sales or purchases),
        ''' which the operation searches leave out.
        ''' </summary>
        Public Shared Property Operacoes_Internas_Tipos As New List(Of String)

    End Class

End Module
