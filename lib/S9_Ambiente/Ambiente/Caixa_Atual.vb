Partial Public Module Ambiente

    ''' <summary>
    ''' The cash register open on this computer (a Caixas row of the current branch).
    ''' </summary>
    Public Class Caixa_Atual

        Public Shared Property Ordem As Integer
        Public Shared Property Codigo As String = ""
        Public Shared Property Nome As String = ""

    End Class

End Module
