Partial Public Module Ambiente

    ''' <summary>
    ''' Electronic invoice (NF-e) settings of the branch.
    ''' </summary>
    Public Class NFe

        Public Shared Property Tem_NFe As Boolean
        Public Shared Property NFe_Solicitar_Data_Saida As Boolean
        Public Shared Property NFe_Enviar_Email_Apos_Autorizar As Boolean

    End Class

End Module
