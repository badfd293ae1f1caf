' Runs the stock check on orders when the button is clicked, but first refuses with the standard
' message if Habilita_Corporate is off. A waiting spinner covers the screen while the controller
' call is awaited. Each caught exception becomes an error message and a control to focus. The
' outcome then picks one path: a completion dialog plus a log entry, or an error dialog with focus
' returned to the chosen control.
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows

Partial Public Class Tela_Encomenda_Valida_Estoque
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


    Private Async Sub Button_Valida_Estoque_Click(sender As Object, e As RoutedEventArgs) Handles Button_Valida_Estoque.Click

        ' When Habilita_Corporate is off, the handler shows the standard message and exits before
        ' any spinner or validation starts.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Valida_Estoque, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Focus goes back to the button on error unless a caught exception names a field that has
        ' its own control, as Filial does below.
        Dim Controle_Foco As UIElement = Button_Valida_Estoque
        Dim Msg_Erro As String = ""
        Dim Espera As New Espera_Circular
        ' The spinner is shown before the awaited call so it covers the whole validation.
        Await Modulo_Animacoes.Exibir_TelaAsync(Espera, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, True, Nothing)


        Try

            Await Controlador_Encomenda.Validar_Estoque_Encomendas()

        Catch Exc As Campo_Obrigatorio_Branco

            Msg_Erro = Exc.Message

            ' Only Filial is mapped to a control; any other field name keeps the button as the
            ' focus target and only the message is shown.
            Select Case Exc.Nome_Campo

                Case "Filial"
                    ' Marks the branch text box with the exception's message, in addition to the
                    ' dialog shown later.
                    Me.TextBox_Filial_Codigo.Mensagem_Erro = Exc.Message
                    Controle_Foco = Me.TextBox_Filial_Codigo

            End Select

        Catch Exc As Campo_Incorreto

            Msg_Erro = Exc.Message

            Select Case Exc.Nome_Campo

                Case "Encomenda"
                    Msg_Erro = Exc.Message

            End Select

        Catch Exc As Exception

            ' VB tries Catch clauses in order, so this catch-all must come after the specific
            ' exception types; placed earlier it would take them too.
            Msg_Erro = Exc.Message

        End Try

        ' Every exception is caught above, so this line runs on every path and the spinner is
        ' always hidden.
        Await Modulo_Animacoes.Ocultar_TelaAsync(Espera, 300, 0, True, False, Nothing)

        ' The message is still empty only when no Catch ran, so this is the success path.
        If String.IsNullOrEmpty(Msg_Erro) Then

            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_em_Si, "Verificação de Estoque", "Verificação concluída.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Me.TextBox_Filial_Codigo.Focus()

            ' Example: with 10 in the branch box, the log text becomes "Rodou a rotina para a
            ' Filial - 10".
            Dim Texto_Log As String = "Rodou a rotina para a Filial - " & Me.TextBox_Filial_Codigo.Text
            Util.Log.Log.Escrever(Util.Log.[Enum].Modulo.VENDAS, Util.Log.[Enum].Telas.ENCOMENDA_VALIDA_ESTOQUE, Util.Log.[Enum].Acao_INTERMEDIARIO.PROCESSAR, Texto_Log)

        Else

            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_em_Si, "Atenção", Msg_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Controle_Foco.Focus()

        End If

    End Sub


End Class
