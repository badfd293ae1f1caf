' Starts the download through the parent screen's controller and shows any message it returns in a
' medium-size dialog anchored to the download button.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Extensoes

Partial Public Class UC_NFe_Destinadas_Manifestacoes_Download_NFe

    Private Async Sub Download_NFe()
        Dim Mensagem = Await _Tela_Pai.Controlador.Download_NFe()
        ' A null or empty result shows nothing, so a download that returns no message completes
        ' silently.
        If Not String.IsNullOrEmpty(Mensagem) Then
            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, B_Download, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub

End Class
