''' <summary>Whether the note's freight is replicated over its items before it is sent (the receipt's setting FRETE_REPLICA_MODAL).</summary>
Public Class Funcao_Frete_Replica_Modal

    Public Shared ReadOnly Property Modo_Replicacao_Ativo As Boolean
        Get
            Return Funcao_Geral.Configuracoes.FRETE_REPLICA_MODAL
        End Get
    End Property

End Class
