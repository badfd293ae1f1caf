' Handles the final step of a mailing, either sending e-mails or printing letters, through the
' parent screen's controller. Each button sets the controller's Tipo_Envio, and that value later
' picks the confirmation text and which controller process runs. The controller raises
' Confirma_Envio_Emails_Impressao_Cartas with a count, and the handler asks for confirmation. On
' any answer but "Não" a spinner opens and the chosen process starts. Letters come back through
' Finalizar_Impressao_Cartas as RTF and are printed one per event; Processo_Concluido closes the
' spinner and shows the controller's summary message.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Envio_Email_Impressao_Cartas_Finalizar
    Private WithEvents _Dialogo_Emails_Enviar As S9_Funcoes.Dialogo
    Private _Espera_Circular_Processo As S9_Funcoes.Espera_Circular
    Private WithEvents _Controlador As Classe_Envia_Emails_Impressao_Cartas
    Private Property _Tela_Pai As Tela_Envio_Email_Impressao_Cartas
    Public Property Tela_Pai As Tela_Envio_Email_Impressao_Cartas
        Set(value As Tela_Envio_Email_Impressao_Cartas)
            ' The controller is copied into a WithEvents field, so every Handles _Controlador
            ' handler below is wired only once this setter runs. Set Tela_Pai before any button is
            ' used, or _Controlador is Nothing.
            _Tela_Pai = value

            _Controlador = _Tela_Pai.Controlador
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private Sub _Dialogo_Emails_Enviar_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Emails_Enviar.Dialogo_Concluido
        Try
            ' Only "Não" cancels; any other button, including "Sim", goes on to start the process.
            If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

            Inicia_Espera_Circular_Processo()

            ' Tipo_Envio was set by whichever button started the flow, so it chooses between
            ' printing letters and dispatching e-mails.
            If Tela_Pai.Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Carta) Then
                _Controlador.Impressao_Cartas_Mala_Direta()
            Else
                _Controlador.Verificar_Limite_Emails_Demonstracao()

                _Controlador.Dispara_Emails_Mala_Direta()
            End If
        Catch ex As Exception
            ' On failure the spinner is hidden before the message appears, so the dialog is not
            ' left behind the waiting screen.
            Cancela_Espera_Circular_Processo()
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

    Private Sub _Controlador_Confirma_Envio_Emails_Impressao_Cartas(Quantidade As Long) Handles _Controlador.Confirma_Envio_Emails_Impressao_Cartas
        ' The spinner is hidden first and the dialog is built in the callback, so the confirmation
        ' opens after the waiting screen is gone.
        Cancela_Espera_Circular_Processo(
            Sub()
                ' A zero count shows a notice and stops; no confirmation dialog is created.
                If Quantidade = 0 Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não existe(m) contato(s) selecionado(s) para a impressão de cartas. Favor verificar.")

                    Exit Sub
                End If

                ' Example: Quantidade 3 gives "Será(ão) enviado(s) 3 e-mail(s). Deseja
                ' continuar?"; letters replace both the text and the focused button.
                Dim _Mensagem_Confirmacao As String = "Será(ão) enviado(s) " & Quantidade & " e-mail(s). Deseja continuar?"
                Dim _Controle_Foco As Control = B_Enviar_Emails

                If Tela_Pai.Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Carta) Then
                    _Mensagem_Confirmacao = "Será(ão) impressa(s) " & Quantidade & " carta(s). Deseja continuar?"
                    _Controle_Foco = B_Imprimir_Cartas
                End If

                ' The dialog is stored in the WithEvents field so that its Dialogo_Concluido
                ' reaches the handler above, which starts the process.
                _Dialogo_Emails_Enviar = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _Mensagem_Confirmacao,
                                                        {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                        False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, _Controle_Foco, False, "", True, False)
            End Sub)
    End Sub

    Private Sub _Controlador_Finalizar_Impressao_Cartas(Mensagem As String) Handles _Controlador.Finalizar_Impressao_Cartas
        Try
            Dim documentoFlow = New System.Windows.Documents.FlowDocument
            Dim _Texto_Rico = New System.Windows.Documents.TextRange(documentoFlow.ContentStart, documentoFlow.ContentEnd)
            ' Mensagem is treated as RTF text; its UTF-8 bytes are loaded into an empty
            ' FlowDocument through a TextRange covering the whole document.
            Dim _Controle_Flow = New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Mensagem))

            _Texto_Rico.Load(_Controle_Flow, DataFormats.Rtf)

            ' Leaves a margin of 100 device-independent units on every side of the printed page.
            documentoFlow.PagePadding = New Thickness(100)

            Dim dlg = New System.Windows.Controls.PrintDialog()
            Using ps = New System.Printing.PrintServer
                ' The queue is looked up on the local print server by the name in
                ' Impressora_Selecionada, and printing goes straight to it without showing the
                ' print dialog.
                Using pq = ps.GetPrintQueue(Tela_Pai.Controlador.Impressora_Selecionada)

                    dlg.PrintQueue = pq

                    dlg.PrintDocument(CType(documentoFlow, System.Windows.Documents.IDocumentPaginatorSource).DocumentPaginator, "Impressão de Carta - " & Format(Now(), "dd/MM/yyyy hh:mm:ss"))
                End Using
            End Using

            ' The outcome is counted rather than shown. Any exception, including a printer name
            ' that is not found, only adds to Progresso_Erros.
            _Controlador.Progresso_Sucesso += 1
        Catch ex As Exception
            _Controlador.Progresso_Erros += 1
        End Try
    End Sub

    Private Sub _Controlador_Processo_Concluido() Handles _Controlador.Processo_Concluido
        ' How many letters were printed or e-mails sent, once the spinner has gone.
        Cancela_Espera_Circular_Processo(Sub() S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _Controlador.Mensagem_Envio))
    End Sub


    Private Sub B_Enviar_Emails_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar_Emails.Click

        ' Each button sends its own kind (the confirmation and the process follow Tipo_Envio).
        _Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Email)
        Enviar_Emails(True)

    End Sub

    Private Sub Adicionar_Anexos_Click(sender As Object, e As RoutedEventArgs) Handles Adicionar_Anexos.Click
        Dim _Caminho_Anexo As System.Windows.Forms.OpenFileDialog
        Dim _Abertura As New System.Windows.Forms.OpenFileDialog

        _Abertura.Multiselect = False
        ' The picker starts in the application's start-up folder and allows one file.
        _Abertura.InitialDirectory = Ambiente.Sistema.StartUpPath

        _Caminho_Anexo = _Abertura

        If _Caminho_Anexo.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
            If _Caminho_Anexo.FileNames.Count > 0 Then
                ' Only one attachment path is kept; choosing a file replaces the previous one.
                _Controlador.Controlador_Filtros_Email_Carta.Email_Anexo = _Caminho_Anexo.FileName
            End If
        End If

    End Sub

    Private Sub Remover_Anexos_Click(sender As Object, e As RoutedEventArgs) Handles Remover_Anexos.Click

        ' An empty string clears the attachment.
        _Controlador.Controlador_Filtros_Email_Carta.Email_Anexo = ""

    End Sub

    Private Sub B_Imprimir_Cartas_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir_Cartas.Click

        _Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Carta)
        Imprimir_Cartas()

    End Sub

    Private Sub Numero_Emails_A_Serem_Enviados_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Numero_Emails_A_Serem_Enviados.PreviewTextInput
        ' An empty result from the integer check rejects the typed character, so the box accepts
        ' only integer input.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Async Sub Imprimir_Cartas()
        Dim _Lista_Mala_Direta = Await _Controlador.Retorna_Lista_Mala_Direta_Detalhe()
    End Sub

    ''' <summary>
    ''' With Validar_Emails True it first requires at least one contact with an e-mail filled in;
    ''' the "Enviar mesmo assim" choice calls back with False, which skips that header count.
    ''' </summary>
    Private Async Sub Enviar_Emails(Validar_Emails As Boolean)
        Dim _Emails_Incorretos As IEnumerable(Of Mala_Direta_Detalhe) = Nothing
        Dim _Mensagem As String = ""
        Dim _Controle_Foco As Control = B_Enviar_Emails

        If Validar_Emails Then
            Dim _Quantidade_Emails = Await _Controlador.Verificar_Cabecalho_Envio_Emails()

            If _Quantidade_Emails = 0 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não existe(m) contato(s) com E-mail(s) preenchido(s). Favor verificar os Filtros.")

                Return
            End If
        End If

        Dim _Validacao = Await _Controlador.Valida_Emails_Envio(False, False)

        ' A Nothing result shows nothing. An empty list means no valid address remains, and the
        ' notice is shown with a single OK. A non-empty list holds the invalid contacts, and the
        ' three-choice dialog opens.
        If Not _Validacao Is Nothing Then
            If _Validacao.Count = 0 Then
                _Mensagem = "Não existe(m) contato(s) com E-mail(s) válido(s). Favor verificar os Cadastros ou Filtros."
            Else
                _Emails_Incorretos = _Validacao
                _Mensagem = "Existe(m) " & _Validacao.Count & " contato(s) com e-mail(s) inválido(s). Deseja:"

                Dim _Ultima_Validacao = Await _Controlador.Valida_Emails_Envio(True)
            End If

            If Not _Emails_Incorretos Is Nothing Then
                Dim _Dialogo = New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _Mensagem,
                                                      {"OK", "Copiar E-mails", "Enviar mesmo assim"}, {"Estilo_Botao_Busca", "Estilo_Botao_Gravar", "Estilo_Botao_Gravar"},
                                                      False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Grande, Nothing, _Controle_Foco, False, "", True, False)

                ' "OK" needs no case and just closes. "Copiar E-mails" copies the invalid
                ' contacts' addresses and confirms. "Enviar mesmo assim" restarts the flow without
                ' the header check.
                AddHandler _Dialogo.Dialogo_Concluido,
                    Sub(d As S9_Funcoes.Dialogo, o As S9_Funcoes.Dialogo_Concluido_EventArgs)
                        Select Case d.Botao_Selecionado
                            Case "Copiar E-mails"
                                _Controlador.Copiar_Emails_Incorretos_Area_Transferencia(_Emails_Incorretos)

                                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "E-mails copiados para a Área de Transferência.", , , , , , , _Controle_Foco)

                            Case "Enviar mesmo assim"
                                Enviar_Emails(False)

                        End Select
                    End Sub
            Else
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", _Mensagem, , , , , , , _Controle_Foco)
            End If
        End If

    End Sub

    Private Sub Inicia_Espera_Circular_Processo()
        ' A new spinner is created for each process; the field holds it so that
        ' Cancela_Espera_Circular_Processo can hide the same instance.
        _Espera_Circular_Processo = New S9_Funcoes.Espera_Circular

        _Espera_Circular_Processo.Mensagem.Text = String.Empty
        ' The text is bound by path to Mensagem_Envio on the TextBlock's DataContext. Setting
        ' Mensagem_Envio on the controller below supplies the starting text for the chosen type.
        _Espera_Circular_Processo.Mensagem.SetBinding(System.Windows.Controls.TextBlock.TextProperty, "Mensagem_Envio")

        If _Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Email) Then
            _Controlador.Mensagem_Envio = "Iniciando Processo de Envio de E-Mails..."
        ElseIf _Controlador.Controlador_Filtros_Email_Carta.Tipo_Envio = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Envio_Email_Carta.Carta) Then
            _Controlador.Mensagem_Envio = "Iniciando Processo de Impressão de Cartas..."
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Processo, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)
    End Sub

    Private Sub Cancela_Espera_Circular_Processo(Optional Callback As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)
        ' Callback is passed to the hide routine, so callers can show a dialog after the spinner
        ' is removed. The field is then cleared, which keeps the next process from reusing the old
        ' instance.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Processo, , , , Callback)

        _Espera_Circular_Processo = Nothing
    End Sub


End Class
