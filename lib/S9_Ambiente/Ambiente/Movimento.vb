Partial Public Module Ambiente

    ''' <summary>
    ''' Movement settings. Reached as a property so that the name Movimento, used as a type, still
    ''' means the movement row of the data layer in files that import this module.
    ''' </summary>
    Public ReadOnly Property Movimento As New Configuracao_Movimento

    Public Class Configuracao_Movimento

        ''' <summary>
        ''' Tipo codes of the internal operations (stock moves that are not sales or purchases),
        ''' which the operation searches leave out.
        ''' </summary>
        Public Property Operacoes_Internas_Tipos As New List(Of String)

    End Class

End Module
