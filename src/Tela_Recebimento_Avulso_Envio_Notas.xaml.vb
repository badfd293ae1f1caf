' Drives the last step of a standalone receipt, sending the movement held by the shared controller
' as an NFe or an NFCe, either by button or by the F2, F3 and Escape shortcuts. Each send runs a
' fixed chain of checks and dialogs and stops at the first step that returns False. The chain
' covers a blocked client or product, a dollar-currency warning, ICMS freight and insurance
' spread, per-person apportionment, generation, CFOP check, validation and taxes. It then opens
' the send screen and processes the submission. When automatic sending after authorization is on,
' it hands off to a background routine for tracking, e-mail and DANFE printing. The cost-center
' migration runs after each failure from generation onward and again at the end.
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls


Public Class Tela_Recebimento_Avulso_Envio_Notas
    Private _Task                           As TaskCompletionSource(Of Object) = New TaskCompletionSource(Of Object)
    ''' <summary>
    ''' Movement controller given to the constructor and only assigned there; every step of both
    ''' send flows reads and changes the note through it, and the send screen receives its
    ''' Controlador_Movimento_NFe.
    ''' </summary>
    Private _Controlador_Movimento          As Classe_Movimento_Saida_Tela_Saida

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida
        Get
            Return _Controlador_Movimento
        End Get
    End Property
    ''' <summary>
    ''' Finds the enclosing Tela_Recebimento_Avulso by walking up the visual tree from this control,
    ''' so it resolves only once this screen sits inside such a parent.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Recebimento_Avulso
        Get
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Recebimento_Avulso)(Me, Nothing)
        End Get
    End Property

    Sub New(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida)
        ' Isso é necessário para o designer.
        InitializeComponent()
        ' Adiciona qualquer inicialização após a chamada InitializeComponent().
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>
    ''' Places this screen as a dialog over the given root and content grids; nothing is awaited
    ''' inside, so the returned task completes as soon as Exibir_Dialog returns.
    ''' </summary>
    Public Async Function Exibir(Tela_Raiz As Grid, Tela_Em_Si As Grid) As Task
        Me.Exibir_Dialog(Tela_Raiz, Tela_Em_Si)
    End Function
    ''' <summary>
    ''' Every key is marked handled up front and the flag is cleared only in Case Else, so F2, F3
    ''' and Escape are consumed here even when their button is disabled, while other keys keep
    ''' routing normally.
    ''' </summary>
    Private Sub Tela_Movimento_Atalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Dim Shift As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift

        Select Case e.Key
            ' Focus moves to the button before its handler runs, as with a real click; the
            ' handlers are Async Sub, so the key event returns without waiting for the send.
            Case Key.F2
                If B_Enviar_NFe.IsEnabled Then
                    B_Enviar_NFe.Focus()
                    B_Enviar_NFe_Click()
                End If
            Case Key.F3
                If B_Enviar_NFCe.IsEnabled Then
                    B_Enviar_NFCe.Focus()
                    B_Enviar_NFCe_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Leaving by Back or Escape still runs the cost-center migration, and only after it completes
    ''' is the screen hidden with its animation.
    ''' </summary>
    Private Async Sub B_Voltar_Click() Handles B_Voltar.Click
        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API()
        Await S9_Funcoes.Modulo_Animacoes.Ocultar_TelaAsync(Me)
    End Sub

    ''' <summary>
    ''' Moves keyboard focus to the first focusable element inside the screen once loaded, so key
    ''' presses bubble up to this control's KeyDown handler.
    ''' </summary>
    Private Sub Tela_Movimento_Atalho_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Async Sub B_Enviar_NFe_Click() Handles B_Enviar_NFe.Click
        Await Enviar_NFe()
    End Sub
    ''' <summary>
    ''' NFe flow, in which order matters. The apportionment dialog and the tax-regime value come
    ''' before NFe_Gerar. Generation precedes the CFOP check, validation and tax calculation, which
    ''' all work on the generated note. From NFe_Gerar onward, each early exit first runs the
    ''' migration with False.
    ''' </summary>
    Private Async Function Enviar_NFe() As Task
        Funcao_Geral.Inicia_Processo_Envio_Nota()

        'Verifica se cliente e produto estão bloqueados no sistema
        If Funcao_Verifica_Pendencia_Cliente_Produto.Identifica_ProdutoBLOQ_NOTA(
                                    Funcao_Verifica_Pendencia_Cliente_Produto.Enum_Tipo_Financeiro.Nota,
                                     Nothing,
                                     Me.Controlador_Movimento,
                                     Nothing,
                                     Me) = False Then
            Exit Function
        End If

        ' Only a warning: whatever the currency check finds, the flow goes on to the ICMS step.
        If TemMoedaDolar(Me.Controlador_Movimento) Then

            Dim Tela_Aviso = New S9_Telas.Tela_Aviso_Moeda() With {
                .Usuario_Razao_Social = EXTENSAO_USUARIO.Razao_Social,
                .Usuario_Nome_Fantasia = EXTENSAO_USUARIO.Nome_Fantasia
            }

            Tela_Aviso.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si)

        End If


        If Distribuicao_ICMS_Frete_Seguro(Utilitario_Controlador_DT.Enum_TipoNota.t_NFe) = False Then
            Exit Function

        End If

        'INICIO FUNÇÃO RATEIO
        Dim Rateio As Rateio_por_Pessoa_Tela_Recebimento_Avulso = New Rateio_por_Pessoa_Tela_Recebimento_Avulso(Controlador_Movimento)


        ' The apportionment dialog is awaited, so later steps start only after it finishes; its
        ' outcome does not stop the flow here.
        Await Rateio.Funcao_Rateio_Por_Pessoa_Dialog(Funcao_Rateio.Enum_Tipo_Rateio.Rateio_Por_Pessoa, False)
        'FIM FUNÇÃO RATEIO

        If Regime_Recolhimento_Percentual_Preco_Liquido_Insere_Valor(Utilitario_Controlador_DT.Enum_TipoNota.t_NFe) = False Then
            Exit Function
        End If

        If Me.Controlador_Movimento.NFe_Gerar() = False Then
            ' Same migration as the other exits, reached here through a new Funcao_Geral instance
            ' instead of the shared call.
            Dim funcoes_gerais As Funcao_Geral = New Funcao_Geral
            Await funcoes_gerais.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If

        If Controla_CFOP_Codigo_Especifico_Produtos_Unicos() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Return
        End If

        If Me.Controlador_Movimento.NFe_Validar() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If

        If Me.Controlador_Movimento.Calcular_Impostos = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If


        ' The success path runs the migration too, so it happens before the send screen whether or
        ' not any check above called it.
        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)

        If Funcao_Frete_Replica_Modal.Modo_Replicacao_Ativo = True Then
            Me.Controlador_Movimento.Replica_Dado_NOTA_ITEM(Utilitario_Controlador_DT.Enum_Combo_Replica_DADOS_NOTA_ITEM.FRETE_MODAL)
        End If

        If Funcao_Cliente_Nota_Avulsa.Funcao_Ativa() = False Then
            Await Exibir_Tela_Observacoes()
            ' The log entry is written only together with the observations screen. For record 15
            ' and movement number 320 its text reads "Tela observação Genérica - Id do registro
            ' ->15 Nota número n.320."
            Await Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.MODIFICAR, "Tela observação Genérica - " _
                         & "Id do registro ->" & Me.Controlador_Movimento.Identificacao_Do_Registro & " " _
                         & "Nota número n." & Me.Controlador_Movimento.CONTROLE_NOTA.Itens_Documento.Documento_DT.Numero_Movimento & ".")
        End If

        ' The send screen is bound to the NFe sub-controller and awaited, so NFe_Processar_Envio
        ' submits only after that screen's Exibir completes.
        Dim Tela As Tela_Enviar_NFe = New Tela_Enviar_NFe(Me.Tela_Raiz, Me.Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.NFe) With {.Controlador = Me.Controlador_Movimento.Controlador_Movimento_NFe}
        Await Tela.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si)

        ' aguarda enviar a nota
        'onde rodo o processo de enviar a nota
        If Me.Controlador_Movimento.NFe_Processar_Envio() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If

        ' The routine is an Async Sub and this call is not awaited; control returns here at its
        ' first Await, after its setup and five-second pause, so the post-send functions and final
        ' migration may run while its background work continues.
        If Funcao_Envio_Automatico_Apos_Autorizar.Funcao_Ativa(ENVIO_NFCE_OU_NFE) Then
            Validar_Envio_Automatico_Apos_Autorizar_NFe_NFCe(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe,
                                                             Me.Tela_Em_Si,
                                                             Tela)
        End If

        Await Funcoes_Pos_Envio_NFe()


        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)

    End Function

    ''' <summary>
    ''' Calls the module's observation routine with this screen and the controller; nothing is
    ''' awaited, so the returned task is already complete.
    ''' </summary>
    Private Async Function Exibir_Tela_Observacoes() As Task
        'Executa validação de eXIBIR TELA OBSERVAÇÃO

        Modulo_Movimento_Saida.Exibir_Tela_Observacoes(Me, Me.Controlador_Movimento)

    End Function

    ''' <summary>
    ''' Only when economic-group validation is on, this awaits the dialog that classifies the
    ''' outgoing movement's profit or loss under the general business classification type.
    ''' </summary>
    Private Async Function Funcoes_Pos_Envio_NFe() As Task
        'Funções ao sair da rotina ENVIAR NOTA

        If Funcao_Grupo_Economico.Funcao_Ativa_Validacao Then

            Await Funcao_Grupo_Economico.Exibir_Tela_Dialog_Classificar_Lucro_Prejuizo_Saida(
                                                Funcao_Grupo_Economico.Enum_Tipo_Grupo_Economico.Geral_Empresarial_Classificacao,
                                                  Me.Controlador_Movimento,
                                                     True)
        End If

    End Function

    Private Async Sub Validar_Envio_Automatico_Apos_Autorizar_NFe_NFCe(Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento,
                                                                 Container_Raiz As Grid,
                                                                 Tela_Envio As Tela_Enviar_NFe)
        Dim TaskMsg As TaskCompletionSource(Of Object) = New TaskCompletionSource(Of Object)
        ' True for NFe and set False below for NFCe; the background lambda reads it to decide
        ' whether the tracking substitution runs.
        Dim Substitui_Nota_Por_No_Tracking As Boolean = True

        If S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe = Identificacao Then
            Substitui_Nota_Por_No_Tracking = False
        End If


        ' For NFCe the recipient CPF_CNPJ on the note controller is set to "0" before the e-mail
        ' processing below.
        If S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe = Identificacao Then
            Me.Controlador_Movimento.CONTROLE_NOTA.Documento_Destinatario.CPF_CNPJ = "0"
        End If

        ' Disables the DANFE and e-mail buttons of the send screen, since this routine handles
        ' e-mail and the print question itself.
        Tela_Envio.B_Danfe.IsEnabled = False
        Tela_Envio.B_Email.IsEnabled = False
        ' Blocks the calling thread for five seconds; because this comes before the first Await,
        ' the caller is held for the same time.
        System.Threading.Thread.Sleep(5000)

        ' The background steps run in order: tracking substitution for NFe only, e-mail
        ' processing, UI cleanup and the print question. Any early Exit Function leaves TaskMsg
        ' unset.
        Dim T_Processo_Concluido_XML = Task.Run(
                Async Function()
                    If Substitui_Nota_Por_No_Tracking Then
                        If Await Me.Substitui_Nota_Por_No_Tracking(Tela_Envio) = False Then
                            Exit Function
                        End If
                    End If

                    If Not Me.Controlador_Movimento.NFe_Processar_Envio_Email() Then
                        Exit Function
                    End If

                    ' UI work is marshalled to the dispatcher thread, which removes the XML
                    ' waiting overlay, runs the migration and re-enables the root grid when
                    ' Tela_Em_Si exists. Awaiting the returned task keeps the print question after
                    ' this cleanup.
                    Await Me.Dispatcher.Invoke(
                    Async Function()
                        Utilitario.Tela_Aguarde_XML.Remove_Invoke()

                        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API()
                        If Me.Tela_Em_Si IsNot Nothing Then Me.Tela_Raiz.IsEnabled = True
                    End Function)

                    If S9_Ambiente.Utilitario.Janela_Simples.Pergunta(
                                            Funcao_Envio_Automatico_Apos_Autorizar.Recuperar_Tipo_Envio()) Then

                        ' Printing runs on another pool thread and .Result blocks this background
                        ' thread until it returns; a False result exits without setting TaskMsg.
                        If Not Task.Run(
                                Function() Me.Controlador_Movimento.NFe_Imprimir_Danfe()).Result Then
                            Exit Function
                        End If
                    End If
                    ' Reached only when every step above succeeded, which marks the print question
                    ' as already asked.
                    TaskMsg.SetResult(Nothing)
                End Function)

        Await T_Processo_Concluido_XML

        ' This question is asked after the background task ends only when the task did not
        ' finish (a step stopped early or the print failed); a finished task has asked it already.
        If Not TaskMsg.Task.IsCompleted AndAlso S9_Ambiente.Utilitario.Janela_Simples.Pergunta(
                            Funcao_Envio_Automatico_Apos_Autorizar.Recuperar_Tipo_Envio()) Then
            Me.Controlador_Movimento.NFe_Processar_Impressao_Danfe()

        End If

    End Sub

    Protected Async Sub B_Enviar_NFCe_Click() Handles B_Enviar_NFCe.Click
        Await Enviar_NFCe()
    End Sub

    ''' <summary>
    ''' NFCe flow, parallel to Enviar_NFe, with these differences. It opens with a migration instead
    ''' of Inicia_Processo_Envio_Nota, has no tax-regime value step and passes True to NFe_Gerar. It
    ''' also skips the observations screen and log, and ends with the single-boleto request instead
    ''' of the post-send functions.
    ''' </summary>
    Private Async Function Enviar_NFCe() As Task
        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
        'Verifica se cliente e produto estão bloqueados no sistema
        If Funcao_Verifica_Pendencia_Cliente_Produto.Identifica_ProdutoBLOQ_NOTA(
                                    Funcao_Verifica_Pendencia_Cliente_Produto.Enum_Tipo_Financeiro.Nota,
                                     Nothing,
                                     Me.Controlador_Movimento,
                                     Nothing,
                                     Me) = False Then
            Exit Function
        End If

        If TemMoedaDolar(Me.Controlador_Movimento) Then

            Dim Tela_Aviso = New S9_Telas.Tela_Aviso_Moeda() With {
                .Usuario_Razao_Social = EXTENSAO_USUARIO.Razao_Social,
                .Usuario_Nome_Fantasia = EXTENSAO_USUARIO.Nome_Fantasia
            }

            Tela_Aviso.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si)

        End If
        If Distribuicao_ICMS_Frete_Seguro(Utilitario_Controlador_DT.Enum_TipoNota.t_NFCe) = False Then
            Exit Function
        End If

        'INICIO FUNÇÃO RATEIO
        Dim Rateio As Rateio_por_Pessoa_Tela_Recebimento_Avulso = New Rateio_por_Pessoa_Tela_Recebimento_Avulso(Controlador_Movimento)


        Await Rateio.Funcao_Rateio_Por_Pessoa_Dialog(Funcao_Rateio.Enum_Tipo_Rateio.Rateio_Por_Pessoa, False)
        'FIM FUNÇÃO RATEIO

        If Me.Controlador_Movimento.NFe_Gerar(True) = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If
        If Controla_CFOP_Codigo_Especifico_Produtos_Unicos() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Return
        End If
        If Me.Controlador_Movimento.NFe_Validar() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If
        If Me.Controlador_Movimento.Calcular_Impostos = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If

        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)

        If Funcao_Frete_Replica_Modal.Modo_Replicacao_Ativo = True Then
            Me.Controlador_Movimento.Replica_Dado_NOTA_ITEM(Utilitario_Controlador_DT.Enum_Combo_Replica_DADOS_NOTA_ITEM.FRETE_MODAL)
        End If

        ' Same send screen as the NFe flow, opened with the NFCe identification and the same
        ' sub-controller.
        Dim Tela As Tela_Enviar_NFe = New Tela_Enviar_NFe(Me.Tela_Raiz, Me.Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.NFCe) With {.Controlador = Me.Controlador_Movimento.Controlador_Movimento_NFe}
        Await Tela.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si)


        If Me.Controlador_Movimento.NFe_Processar_Envio() = False Then
            Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)
            Exit Function
        End If

        ' As in the NFe flow, this call is not awaited, so the final migration and boleto request
        ' can run before its background task ends.
        If Funcao_Envio_Automatico_Apos_Autorizar.Funcao_Ativa(ENVIO_NFCE_OU_NFE) Then
            Validar_Envio_Automatico_Apos_Autorizar_NFe_NFCe(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe,
                                                             Me.Tela_Em_Si,
                                                             Tela)
        End If


        Await Funcao_Geral.Migrar_Centro_de_Custo_Para_Array_API(False)

        ' Last step asks Utilitario_TE for a single boleto; either result ends the method.
        If Not Utilitario_TE.TE_Pedir_Boleto_Unico() Then
            Return
        End If
    End Function

    ''' <summary>
    ''' Async Sub wrapper around the controller's DANFE print processing; callers cannot await it.
    ''' </summary>
    Private Async Sub Controlador_Movimento_NFe_Processar_Impressao_Danfe()
        Me.Controlador_Movimento.NFe_Processar_Impressao_Danfe()

    End Sub

    ''' <summary>
    ''' Awaits a log write filed under the Movimento module and this screen's
    ''' Recebimento_Avulso_Envio_Notas entry, with the given action and text.
    ''' </summary>
    Private Async Function Grava_Log_V2(Tipo As S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO, Texto As String) As Task
        Await S9_Classe_Dados.Util.Log.Log.EscreverAsync(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, S9_Classe_Dados.Util.Log.[Enum].Telas.Recebimento_Avulso_Envio_Notas, Tipo, Texto)
    End Function
End Class
