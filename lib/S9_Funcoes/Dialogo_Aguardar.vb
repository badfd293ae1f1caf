Imports System.Windows

''' <summary>The "please wait" overlay of a long task: one at a time, shown over Tela_Raiz and hidden by Ocultar_Aguarde.</summary>
Public Module Dialogo_Aguardar

    Private _Espera As Espera_Circular

    Public Sub Exibir_Aguardar(Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Optional Mensagem As String = "Aguarde...")
        Ocultar_Aguarde()
        _Espera = Modulo_Animacoes.Exibir_Espera(Mensagem, Tela_Raiz, Tela_Em_Si)
    End Sub

    Public Sub Ocultar_Aguarde()
        If _Espera Is Nothing Then Exit Sub
        _Espera.Ocultar(300)
        _Espera = Nothing
    End Sub

End Module
