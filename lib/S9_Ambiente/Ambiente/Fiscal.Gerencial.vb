Partial Public Module Ambiente

    Partial Public Class Fiscal

        ''' <summary>
        ''' Management reports of the fiscal printer.
        ''' </summary>
        Public Class Gerencial

            ''' <summary>Index of the general management report programmed in the printer.</summary>
            Public Shared Property Indice_Geral As Integer = 1

        End Class

    End Class

End Module
