Partial Public Module Ambiente

    Partial Public Class Fiscal

        ''' <summary>
        ''' Card-payment (TEF) settings of this computer.
        ''' </summary>
        Public Class TEF

            Public Shared Property Instancia As New TEF

            ''' <summary>Folder of the TEF manager's exchange files.</summary>
            Public Property Caminho_Gerenciador As String = ""

        End Class

    End Class

End Module
