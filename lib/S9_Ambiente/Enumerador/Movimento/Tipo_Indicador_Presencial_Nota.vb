Namespace Enumerador.Movimento

    Public Enum Tipo_Indicador_Presencial_Nota
        Presencial = 1
        Operacao_Presencial = 1
        NFCe_em_operacao_com_entrega_a_domicilio = 4
        NFC_e_Operacao_Com_Entrega_Em_Domicilio_Primario = 4
        Para_Entrega_Domicilio = 4
        Entrega_Em_Domicilio = 4
        Internet = 2
        Nao_se_aplica = 0
        Operacao_Presencial_Primario = 1
        Entrega_Domicilio = 4
    End Enum

End Namespace
