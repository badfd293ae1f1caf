' Sends error data and a photo through the controller while a circular wait indicator covers the
' screen.
Imports System.Data.Entity
Imports S9_Funcoes

Partial Public Class ErrorSendDialog

    Public Async Sub Enviar_Erros(Erros As Object, Foto As Object)
        _Espera = New Espera_Circular()
        Try
            Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_Em_Si)
            Await Controlador.Envia_Erros(Erros, Foto)
            Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Sub()
                                                                 End Sub, False, Nothing)
        Catch ex As Exception
            ' On failure the indicator is hidden first, and the error dialog is shown from its
            ' completion callback.
            Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Sub() ShowErrorDialog(ex), False, Nothing)
        End Try
    End Sub

End Class
