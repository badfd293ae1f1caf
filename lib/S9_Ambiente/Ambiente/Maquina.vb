Partial Public Module Ambiente

    ''' <summary>This computer as the printing settings name it (the same name as Computador_Atual.Nome).</summary>
    Public Class Maquina

        Public Shared ReadOnly Property Nome_Maquina As String
            Get
                Return Computador_Atual.Nome
            End Get
        End Property

    End Class

End Module
