''' <summary>The kinds the note sending's steps are told: the note (NF-e or NFC-e) and the note's data replicated over its items.</summary>
Public Class Utilitario_Controlador_DT

    Public Enum Enum_TipoNota
        t_NFe
        t_NFCe
    End Enum

    Public Enum Enum_Combo_Replica_DADOS_NOTA_ITEM
        FRETE_MODAL
    End Enum

End Class
