''' <summary>
''' The settings a movement screen's panels read whatever the kind of movement: how the movement's
''' additional text (observation) may be changed - freely, only by adding lines, or not at all.
''' </summary>
Public Interface IConfiguracoes_Movimento

    ReadOnly Property Texto_Adicional_Livre_Edicao As Boolean
    ReadOnly Property Texto_Adicional_Somente_Adicionar As Boolean
    ReadOnly Property Texto_Adicional_Nao_Permitir As Boolean

End Interface
