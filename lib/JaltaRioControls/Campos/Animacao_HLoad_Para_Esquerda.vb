''' <summary>
''' Posto entre os itens de um menu ou painel, faz os itens do mesmo Slot (Slot_Pertence) entrarem
''' deslizando para a esquerda quando aparecem.
''' </summary>
Public Class Animacao_HLoad_Para_Esquerda
    Inherits Animacao_HLoad_Para_Direita

    Protected Overrides ReadOnly Property Deslocamento As Double
        Get
            Return 40
        End Get
    End Property

End Class
