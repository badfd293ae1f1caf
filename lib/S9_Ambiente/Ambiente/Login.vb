Partial Public Module Ambiente

    ''' <summary>
    ''' The company login of the program's other edition: the company whose rows that edition's PostgreSQL database
    ''' holds, its code read by the start from the settings (Empresa).
    ''' </summary>
    Public Class Login

        Public Shared ReadOnly Property Empresa_Selecionada As New Empresa

        Public Class Empresa
            Public Property Codigo As String = ""
        End Class

    End Class

End Module
