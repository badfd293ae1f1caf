''' <summary>
''' License screen whose constructor only sets Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar to
''' False after base construction.
''' </summary>
Public Class Tela_Licencas_Fiscal
    Inherits Tela_Licencas

    Public Sub New()

        MyBase.New()

        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
    End Sub

End Class
