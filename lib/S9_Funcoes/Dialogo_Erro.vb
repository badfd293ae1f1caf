Imports System.Windows

''' <summary>The error dialog a screen shows over itself when an operation was refused.</summary>
Public Module Dialogo_Erro

    ''' <summary>Shows Mensagem as an error over Tela_Raiz (the screen Origem asked for it).</summary>
    Public Sub Mensagem_Erro(Origem As Object, Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Mensagem As String)
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Erro:=True)
    End Sub

End Module
