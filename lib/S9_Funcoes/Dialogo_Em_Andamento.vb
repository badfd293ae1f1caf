Imports S9_Funcoes.Animacoes

''' <summary>Wait overlay shown over a screen while a long task runs; Fechar takes it away and then runs the callback.</summary>
Public Class Dialogo_Em_Andamento
    Inherits Espera_Circular

    Public Sub New()
        Mensagem.Text = "Aguarde, processando..."
    End Sub

    ''' <summary>Shows a new overlay over Tela_Raiz with Tela_Em_Si disabled.</summary>
    Public Shared Shadows Function Exibir(Tela_Raiz As Windows.UIElement, Tela_Em_Si As Windows.UIElement) As Dialogo_Em_Andamento
        Dim Andamento As New Dialogo_Em_Andamento
        Modulo_Animacoes.Exibir_Tela(Andamento, Tela_Raiz, Tela_Em_Si, True, 200, 0, False)
        Return Andamento
    End Function

    Public Shadows Sub Fechar(Optional CallBack As Opacidade_CallBack = Nothing)
        Ocultar(200, 0, CallBack)
    End Sub
End Class
