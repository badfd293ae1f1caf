Partial Public Module Ambiente

    Partial Public Class Fiscal

        ''' <summary>
        ''' Whether the program runs in fiscal mode and the fiscal parameters of this computer.
        ''' </summary>
        Public Class Geral

            Public Shared Property Instancia As New Geral

            ''' <summary>True in the fiscal program: dock buttons are hidden and the *_Fiscal paths run.</summary>
            Public Shared Property Executando_Fiscal As Boolean

            ''' <summary>Skips the fiscal-printer checks (fiscal mode only).</summary>
            Public Shared Property Ignorar_Verificacoes As Boolean

            Public Property Ordem_Parametros_Fiscal As Integer
            Public Property Somente_Cadastro As Boolean
            Public Property Mostra_NF_Manual_Junto_Cupom As Boolean
            Public Property Emite_NFCe As Boolean

            ''' <summary>State (UF) of the fiscal installation.</summary>
            Public Property Estado As String = ""

        End Class

    End Class

End Module
