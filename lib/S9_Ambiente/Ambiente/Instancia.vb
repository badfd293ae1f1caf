Partial Public Module Ambiente

    ''' <summary>
    ''' This running instance of the program: the preferences of its user at this computer, set at start.
    ''' </summary>
    Public Class Instancia

        Public Shared ReadOnly Property Preferencias_Frente_Caixa As New Preferencias_Caixa

        ''' <summary>Front desk (cash register) preferences.</summary>
        Public Class Preferencias_Caixa
            ''' <summary>After the note is sent, select the cash payment form by itself.</summary>
            Public Property AVANCAR_AUTOMATICAMENTE_SELECIONAR_FORMA_PAGAMENTO As Boolean
        End Class

    End Class

End Module
