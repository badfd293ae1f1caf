''' <summary>
''' The buttons of a question asked through the Dialogo extension (Extensoes) and the button the user chose.
''' </summary>
Public Class S9_Com_Dialogo

    ''' <summary>The buttons the dialog shows.</summary>
    Public Enum Botoes_Dialogo
        Ok
        Sim_Nao
    End Enum

    ''' <summary>The button chosen; Nenhum when the dialog was closed without a choice.</summary>
    Public Enum Botao_Dialogo_Escolhido
        Nenhum
        Ok
        Sim
        Nao
    End Enum

End Class
