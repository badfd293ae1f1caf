''' <summary>
''' Release screen variant that sets Mostra_Acoplar_Desacoplar to False when constructed.
''' </summary>
Public Class Tela_Liberacao_De_Movimento_Fiscal
    Inherits Tela_Liberacao_De_Movimento

    Public Sub New()

        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

    End Sub

End Class
