Partial Public Module Ambiente

    ''' <summary>
    ''' State of the management module's window: the tab host where child screens open and
    ''' whether one is open. The module's window sets it.
    ''' </summary>
    Public Class Gestao

        Public Shared Property Abas_Form_Filho As Object
        Public Shared Property Form_Filho_Aberto As Boolean

        ''' <summary>Animate a child tab only after its parent has finished opening.</summary>
        Public Shared Property Animacao_Abertura_Aba_Form_Depois_do_Pai_Pronto As Boolean = True

    End Class

End Module
