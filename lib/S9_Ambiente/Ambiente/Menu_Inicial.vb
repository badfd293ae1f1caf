Partial Public Module Ambiente

    ''' <summary>
    ''' State of the initial menu: the screen open over it. The menu window sets it.
    ''' </summary>
    Public Class Menu_Inicial

        Public Shared Property Tela_Aberta As Object

        ''' <summary>Animate a screen only after its parent has finished opening.</summary>
        Public Shared Property Animacao_Abertura_Form_Depois_do_Pai_Pronto As Boolean = True

    End Class

End Module
