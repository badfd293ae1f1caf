''' <summary>
''' Database system-info screen whose constructor only sets
''' Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar to False.
''' </summary>
Public Class Tela_Informacoes_Sistema_BD_Fiscal
    Inherits Tela_Informacoes_Sistema_BD

    Public Sub New()

        MyBase.New()
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
    End Sub

End Class
