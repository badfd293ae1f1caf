Partial Public Module Ambiente

    ''' <summary>
    ''' Parameters of the operation groups of the sale screens, set at start (none asks anything by
    ''' default).
    ''' </summary>
    Public Class Parametros

        ''' <summary>
        ''' Simplified sale of a customer linked to a loyalty card whose consumer CPF is left out: ask before
        ''' saving it when its points or the note's CPF changed.
        ''' </summary>
        Public Shared ReadOnly Property OPFD_OPERACAO_SIMPLIFICADA_CONFIRMAR_QUANDO_TEM_CLIENTE_VINCULADO_E_IGNORAR_CPF_CONSUMIDOR As New Grupo_Confirmacao

        Public Class Grupo_Confirmacao
            Public Property PERGUNTAR_AO_GRAVAR_ALTERACAO As Boolean
        End Class

    End Class

End Module
