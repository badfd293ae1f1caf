''' <summary>
''' Note model swap control for exit movements: after the base fill-in validation, the movement
''' controller also validates the note model.
''' </summary>
Public Class UC_Movimento_Troca_Modelo_Nota_Saida
    Inherits UC_Movimento_Troca_Modelo_Nota

    Private Tela_Pai As ITela_Movimento

    Sub New(ByVal Tela_Pai As ITela_Movimento)
        MyBase.New(Tela_Pai)
        Me.Tela_Pai = Tela_Pai
    End Sub

    Protected Overrides Sub Valida_Preenchimento()
        MyBase.Valida_Preenchimento()
        Me.Tela_Pai.Controlador_Movimento.Valida_Modelo_Nota()
    End Sub
End Class
