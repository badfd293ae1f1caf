''' <summary>
''' Release-code screen built by passing False to the base constructor, then setting
''' Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar to False.
''' </summary>
Public Class Tela_Informar_Codigo_Liberacao_Corporate_Plus_Fiscal
    Inherits Tela_Informar_Codigo_Liberacao_Corporate_Plus

    Public Sub New()
        MyBase.New(False)
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
    End Sub

End Class
