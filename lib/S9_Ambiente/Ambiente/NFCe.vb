Partial Public Module Ambiente

    ''' <summary>
    ''' Consumer electronic invoice (NFC-e) settings of the branch.
    ''' </summary>
    Public Class NFCe

        Public Shared Property Tem_NFCe As Boolean

        ''' <summary>Send the customer's address when the total is above NFCe_Valor_Condicao_Enviar_Endereco.</summary>
        Public Shared Property NFCe_Enviar_Endereco_Valor_Total_Superior As Boolean
        Public Shared Property NFCe_Valor_Condicao_Enviar_Endereco As Decimal

        Public Shared Property NFCe_Enviar_Email_Apos_Autorizar As Boolean
        Public Shared Property Ignorar_Inconsistencia_Produtos_Numeral As Boolean

    End Class

End Module
