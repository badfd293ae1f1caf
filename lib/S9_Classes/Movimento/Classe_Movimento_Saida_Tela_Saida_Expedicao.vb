''' <summary>
''' The sales search of the expedition screen: a controller of exit movements used only to search
''' and read them (the screen sets its filters: stock effected, undone ones left out).
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Expedicao
    Inherits Classe_Movimento_Saida_Tela_Saida

    Public Sub New()
        MyBase.New(True)
    End Sub

End Class
