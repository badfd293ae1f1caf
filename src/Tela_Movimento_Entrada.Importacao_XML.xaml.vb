' Handles the return from an import screen that the caller passes in. It hides that screen, shows
' a spinner, saves the current line through the movement controller and clears Importando_XML.
' Focus then moves to the current tab's target control and the action is logged. Any exception is
' shown in a dialog before the spinner is hidden.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows


Partial Public Class Tela_Movimento_Entrada
    Inherits MovementScreenBase

#Region " DECLARAÇÕES "


#End Region

#Region " PROPRIEDADES "


#End Region

#Region "  CONSTRUTORES "

#End Region


#Region " EVENTOS "

    Private Async Sub Retornar_Botao_Clicado(_telaImportarXml As UIElement)

        ' The passed screen is hidden before the spinner appears, so only the spinner covers the
        ' parent screen while saving.
        Await Modulo_Animacoes.Ocultar_TelaAsync(_telaImportarXml, 300, 0, True, True, Nothing)

        Dim Espera As New Espera_Circular
        Dim Msg_Erro As String = Nothing
        Await Modulo_Animacoes.Exibir_TelaAsync(Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

        Try
            Controlador_Movimento.Gravar_Linha()
            ' The flag is cleared only after Gravar_Linha returns; if Gravar_Linha throws,
            ' Importando_XML stays True.
            Controlador_Movimento.Importando_XML = False

            Dim Objeto_Foco = Retorna_Objeto_Foco_Aba_Atual()
            Objeto_Foco.Focus()

            'Grava Log do Toque
            Grava_Log_V2(Util.Log.[Enum].Acao_INTERMEDIARIO.NAO_DEFINIDO, "Gravou Tela de Informações de Importação", True, True)

        Catch Exc As Exception
            Msg_Erro = Exc.Message
        End Try

        If Not String.IsNullOrWhiteSpace(Msg_Erro) Then
            ' The error dialog is awaited while the spinner is still up, so the spinner goes away
            ' only after the user closes the dialog.
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", Msg_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End If

        Await Modulo_Animacoes.Ocultar_TelaAsync(Espera, 300, 0, True, False, Nothing)
    End Sub

#End Region

End Class
