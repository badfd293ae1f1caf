' Runs the fiscal-document actions of a movement screen: cancelling an NF-e (model 55), sending
' its correction letter, opening DANFEs, e-mailing NF-e and NFC-e (model 65), sending and querying
' NFC-e, and exporting XML. Each mouse handler first reloads the movement's fiscal-document
' summary with Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem), so the Tem_Documento,
' Resumo_Documento and Linha checks that follow see current data. It then refuses with a dialog on
' a new row, offline mode, a missing or non-issued note, an exported note or a missing permission.
' Only after those checks does it open a child screen through Exibir_Tela and write a log entry.
' Enviar_NFCe returns a Task that completes once the user finishes, and the NFC-e menu entries
' delegate to Modulo_Movimento_Saida.
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes 'Dialogo.Exibir - Evento "CallBack" do Dialogo de Confirmação. 
Imports S9_Excecao.Excecoes.NFe


Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal

#Region "Eventos B_NFe's"
    ''' <summary>
    ''' Cancels the movement's NF-e by opening Tela_Cancelar_NFe, after the movement, connection,
    ''' issue, authorization, export and permission checks have passed in that order.
    ''' </summary>
    Private Sub B_NFe_Cancelar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Cancelar.MouseUp
        ' A movement that is not yet saved or found has no fiscal documents to act on, so every
        ' action stops here first.
        If Controlador_Movimento.Linha_Nova = True Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Me.Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        ' Cancellation is refused offline, before any fiscal lookup is made.
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Me.Exibir_Dialogo("Atenção", "Não será possível cancelar uma NF-e quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            Dim Linha_Doc_Fiscal As Movimento_Documentos_Fiscais
            Dim Tela_Cancelar_Nfe As Tela_Cancelar_NFe

            ' Reloads the fiscal summary for this movement's Ordem, so the Tem_Documento and
            ' Resumo_Documento checks below read this movement's documents and not stale ones.
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)

            ' Any exception raised by the permission check falls into the Catch below, where its
            ' message is shown and the cancel stops.
            Verificar_Permissao_Cancelar_NFe()

            'Verifica se a NFe está emitida
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") = False OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                ' A model 55 summary that is missing or has Tipo_Documento "T" is treated as not
                ' issued.
                Exibir_Dialogo("Atenção", "NFe não emitida.")
                Exit Sub
            Else
                Linha_Doc_Fiscal = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55")
            End If

            'Verifica se a NFe está autorizada.
            If Linha_Doc_Fiscal.Protocolo_Autorizacao = "" Then
                ' An empty authorization protocol means there is nothing authorized to cancel.
                Exibir_Dialogo("Atenção", "Não é possível cancelar uma NFe não autorizada.")
                Exit Sub
            End If
            ' Here the export flag is read from the model 55 summary row, while the correction
            ' letter and DANFE handlers read it from Controlador_Documentos_Fiscais.Linha.
            If Linha_Doc_Fiscal.Exportada = True Then
                Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbNewLine &
                                      "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
                Exit Sub
            End If

            ' The event controller is given the cancellation event type and the current movement
            ' controller before the screen that uses them is built.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Tipo_Evento = Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Controlador_Movimento = Me.Controlador_Movimento
            ' Tela_Cancelar_NFe receives the same event type as the controller, so the two agree
            ' on which event is being built.
            Tela_Cancelar_Nfe = New Tela_Cancelar_NFe(Me.Controlador_Movimento, Me.Tela_Raiz, Me.Tela_Em_Si, Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento)
            ' AfterCancelMovement runs when the cancel screen closes.
            AddHandler Tela_Cancelar_Nfe.Fechou_Tela, AddressOf AfterCancelMovement

            ' FindNfeDefault is passed as the delegate argument of Exibir_Tela.
            Exibir_Tela(Tela_Cancelar_Nfe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf FindNfeDefault)
            ' The log entry is written as soon as the screen opens, not after the event is sent,
            ' and uses ?. so a missing NF-e row logs an empty number.
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO,
                         "Cancelou NFe. Número: " & CType(Controlador_Movimento.Controlador_Movimento_NFe, S9_Classes.Classe_Movimento_NFe).Linha?.Numero)
        Catch ex As Exception
            ' Any failure in the lookups, the permission check or the screen setup is reported
            ' only by its message.
            Me.Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Empty overridable hook that derived screens may fill in; this file never calls it.
    ''' </summary>
    Public Overridable Sub Verifica_Desefetivacao_Movimento()
    End Sub
    ''' <summary>
    ''' Opens the correction-letter flow for the movement's NF-e.
    ''' </summary>
    Private Sub B_NFe_Carta_Correcao_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Carta_Correcao.MouseUp
        Abrir_Carta_Correcao()
    End Sub
    ''' <summary>
    ''' Opens the NF-e correction-letter screen, guarded by _Chamou_Tela so that a second call
    ''' arriving while the first is still running returns at once.
    ''' </summary>
    Private Sub Abrir_Carta_Correcao()
        'Chama a tela de Carta de Correção Por causa do Send Keys que estava chamando em duplicidade
        If _Chamou_Tela = True Then Exit Sub
        ' The flag is set before any check, and every early Exit Sub below clears it again, so a
        ' refused attempt never blocks the next one.
        _Chamou_Tela = True

        ' The same new-row and offline checks as cancellation, each one clearing the re-entry flag
        ' before it returns.
        If Controlador_Movimento.Linha_Nova = True Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Me.Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual)
            _Chamou_Tela = False
            Exit Sub
        End If
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Me.Exibir_Dialogo("Atenção", "Não será possível enviar carta de correção de uma NF-e quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            _Chamou_Tela = False
            Exit Sub
        End If

        ' Inside the Try, any exception skips to the Catch, and the flag is then reset after the
        ' End Try.
        Try
            'Pesquisa a Movimento_Documentos_Fiscais
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            'Verifica se existe uma NFe emitida.
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") = False OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                Exibir_Dialogo("Atenção", "NFe não emitida.")
                _Chamou_Tela = False
                Exit Sub
            End If

            'Verifica se a NFe foi exportada para impedir a atlteração.
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada = True Then
                ' An exported note is left to the program that sent it, so no correction is
                ' allowed here.
                Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbNewLine &
                                      "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
                _Chamou_Tela = False
                Exit Sub
            End If

            ' Sets the correction event type and the movement controller on the event controller,
            ' the same way cancellation does, before the permission checks.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Tipo_Evento = Enumerador.Movimento.NFe.Tipo_Evento.Correcao

            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Controlador_Movimento = Me.Controlador_Movimento
            ' The permission comes from a different class for sales and for entries, so
            ' Permissoes_Movimento is cast according to Tipo_Operacao; other operation types skip
            ' the check.
            If Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida AndAlso CType(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Classe_Movimento_Saidas_Permissoes_Func).VENDAS_PODE_NFE_CARTA_CORRECAO() = False Then
                Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar enviar carta de correção.", Retorna_Objeto_Foco_Aba_Atual)
                _Chamou_Tela = False
                Exit Sub
            ElseIf Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada AndAlso CType(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Classe_movimento_Entrada_Permissoes_Func).ENTRADAS_PERMITE_NFE_CARTA_CORRECAO() = False Then
                Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar enviar carta de correção.", Retorna_Objeto_Foco_Aba_Atual)
                _Chamou_Tela = False
                Exit Sub
            End If

            ' Encontra_NFe loads the NF-e for the event controller before the correction screen is
            ' built on it.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Encontra_NFe(Enumerador.Movimento.Identificacao_Documento.NFe)

            ' The screen receives the Correcao event type to match the controller's Tipo_Evento.
            Dim Tela_Correcao As New Tela_NFe_Carta_Correcao(Me.Controlador_Movimento, Tela_Raiz, Tela_Em_Si, Enumerador.Movimento.NFe.Tipo_Evento.Correcao)

            ' Unlike the cancel screen, no delegate is passed to Exibir_Tela here.
            Exibir_Tela(Tela_Correcao, Tela_Raiz, Tela_Em_Si, True, 300, 0)
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO,
                         "Abriu a tela Carta de Correção NFe. Número: " & CType(Controlador_Movimento.Controlador_Movimento_NFe, S9_Classes.Classe_Movimento_NFe).Linha?.Numero)

        Catch ex As Exception
            ' The inner exception's message is preferred when present, because the outer message
            ' may only be a wrapper.
            If ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message IsNot Nothing Then
                Exibir_Dialogo("Atenção", ex.InnerException.Message)
            Else
                Exibir_Dialogo("Atenção", ex.Message)
            End If
        End Try
        ' Reached on success and after the Catch, so the guard is always released once the screen
        ' has been shown or refused.
        _Chamou_Tela = False
    End Sub
    ''' <summary>
    ''' Opens the NF-e DANFE after the same issued and exported checks, without the new-row or
    ''' offline checks.
    ''' </summary>
    Private Sub B_NFe_Danfe_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Danfe.MouseUp
        Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Me.Controlador_Movimento.Linha.Ordem)

        ' A missing model 55 summary, or one with Tipo_Documento "T", stops the DANFE.
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") = False OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
            Exibir_Dialogo("Atenção", "NFe não emitida.")
            Exit Sub
        End If

        ' The export flag is read from the current fiscal-document row that Pesquisar loaded.
        If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada = True Then
            Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbNewLine &
                                      "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Exit Sub
        End If

        Try
            ' Instancia_Classe_Danfe is called on each click, so a derived screen can supply the
            ' DANFE class.
            Dim Danfe = Me.Instancia_Classe_Danfe()
            Danfe.Abrir_Danfe(Me.Controlador_Movimento.Controlador_Movimento_NFe, Enumerador.Movimento.Identificacao_Documento.NFe)

            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO,
                         "Abriu Abriu o DANFE da NFe. Número: " & CType(Controlador_Movimento.Controlador_Movimento_NFe, S9_Classes.Classe_Movimento_NFe).Linha.Numero)

        Catch ex As Sem_XML_Para_Deserializar
            Me.Exibir_Dialogo("Atenção", "O DANFE não pode ser impresso pois o XML não foi gerado.")
        Catch ex As Exception
            Me.Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' The NF-e e-mail button shares its routine with NFC-e, passing the document identification.
    ''' </summary>
    Private Sub B_NFe_Email_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Email.MouseUp
        Me.Enviar_Email_NFe_NFce(Enumerador.Movimento.Identificacao_Documento.NFe)
    End Sub

    ''' <summary>
    ''' Opens the e-mail screen for the movement's NF-e or NFC-e, selected by Identificacao, only
    ''' when the Habilita_Corporate_Plus flag is on and the note is authorized.
    ''' </summary>
    Protected Sub Enviar_Email_NFe_NFce(Identificacao As Enumerador.Movimento.Identificacao_Documento)
        ' This check runs before any lookup, so nothing is loaded when the flag is off.
        If Ambiente.Seguranca.Habilita_Corporate_Plus = False Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Nothing, Nothing, False, "", , Nothing, B_Email)
            Exit Sub
        End If

        ' Acha1 loads the NFe row for this movement's Ordem and the given identification, and that
        ' row becomes the selected item the e-mail screen works on.
        Me.Controlador_Movimento.Controlador_Movimento_NFe.Acha1(Me.Controlador_Movimento.Linha.Ordem, Identificacao)
        Me.Controlador_Movimento.Controlador_Movimento_NFe.Item_Selecionado = Me.Controlador_Movimento.Controlador_Movimento_NFe.Linha

        ' A null or empty authorization protocol means the note was never authorized, so there is
        ' no authorized document to send.
        If String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Movimento_NFe.Linha.Protocolo_Autorizacao) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                           "Não é possível enviar e-mail de uma nota não autorizada.",
                           Nothing, Nothing, False, "", , Nothing, B_Email)
            Exit Sub
        End If

        ' The e-mail screen receives the NFe controller itself, with its selected row set just
        ' above.
        Dim Tela_Enviar_Email As New UC_Movimento_Enviar_Email_NFe(Me.Tela_Raiz, Me.Tela_Em_Si,
                                                                   Me.Controlador_Movimento.Controlador_Movimento_NFe, Identificacao)

        Exibir_Tela(Tela_Enviar_Email, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0)
        ' The log text names the document type from the enum through Ex_Enumeradores.Ler_Nome, for
        ' example the NFCe member's name for the NFC-e button.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO,
                     $"Abriu a tela de envio da {JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Identificacao)} por email. Número: {Controlador_Movimento.Controlador_Movimento_NFe.Linha.Numero}")

    End Sub
    ''' <summary>
    ''' Método que deve ser implementado pelas telas que definem uma permissão do funcionário para a emissão de NFC-e. Como as telas de Entrada e Saída compartilham a mesma classe de permissão a implementação deve ficar em cada uma das telas.
    ''' </summary>
    Protected Overridable Sub Verificar_Permissao_Enviar_NFCe()

    End Sub
#Region "Eventos B_NFCe's"
    ''' <summary>
    ''' Both NFC-e e-mail buttons, the plain one and the one on the DANFE menu, use the same
    ''' routine.
    ''' </summary>
    Private Sub B_NFCe_Email_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFCe_Email.MouseUp, B_NFCe_Danfe_Enviar_Email.MouseUp
        Me.Enviar_Email_NFe_NFce(Enumerador.Movimento.Identificacao_Documento.NFCe)
    End Sub

    ''' <summary>
    ''' Exposes the NFC-e send to callers through the ITela_Movimento interface by reusing the
    ''' button handler.
    ''' </summary>
    Public Sub Chamar_Enviar_NFCe() Implements ITela_Movimento.Enviar_NFCe
        Me.B_NFCe_MouseUp()
    End Sub
    ''' <summary>The DANFE of the movement's NFC-e (model 65); what stops it is shown.</summary>
    Public Overridable Sub B_NFCe_Danfe_MouseUp() Handles B_NFCe_Danfe.MouseUp
        ' The summary is reloaded before the model 65 checks, as in the NF-e DANFE handler.
        Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Me.Controlador_Movimento.Linha.Ordem)

        ' A missing model 65 summary, or one with Tipo_Documento "T", is reported as not issued.
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") = False OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Tipo_Documento = "T" Then
            Exibir_Dialogo("Atenção", "NFCe não emitida.")
            Exit Sub
        End If

        ' An exported NFC-e is left to its external sender.
        If Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada = True Then
            Dialogo_Modal.Mostrar("Atenção", "Esta NFCe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbNewLine &
                                      "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Exit Sub
        End If

        Try
            ' Opens the NFC-e DANFE without a list of Ordem values and without the final flag used
            ' by the automatic print further down.
            Dim Danfe = Me.Instancia_Classe_Danfe()
            Danfe.Abrir_Danfe(Me.Controlador_Movimento.Controlador_Movimento_NFe, Enumerador.Movimento.Identificacao_Documento.NFCe)
            ' The log has no number here, unlike the NF-e DANFE log.
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO, "Abriu o DANFE da NFCe")
        Catch ex As Exception
            Me.Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Envia a NFC-e avaliando se todo o movimento já está de acordo antes de abrir a tela de transmissão.   
    ''' </summary>
    Protected Function Enviar_NFCe() As Task
        ' This source completes only when the send screen closes or an error dialog is dismissed;
        ' each early check returns an already finished task instead.
        Dim ncf = New Threading.Tasks.TaskCompletionSource(Of Object)()

        ' A new row or, offline, a movement already synchronized online returns a completed task
        ' with result 0 after showing its message.
        If Controlador_Movimento.Linha_Nova = True Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Me.Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual)
            Return Task.FromResult(0)
        End If

        ' Offline sending is allowed only while the row still carries offline changes
        ' (Alteracoes_Offline), since a synchronized movement belongs to the online base.
        If Ambiente.Banco_Dados.Base_OffLine = True AndAlso Controlador_Movimento.Linha.Alteracoes_Offline = False Then
            Me.Exibir_Dialogo("Atenção", "Essa " + Me.Controlador_Movimento.Entrada_Saida + " já foi sincronizada para a base online, não será possível " & "enviar a NFC-e.", Retorna_Objeto_Foco_Aba_Atual)
            Return Task.FromResult(0)
        End If

        Try
            ' The overridable permission hook runs inside the Try, so an exception from it ends in
            ' the error dialog and a task result of 0.
            Me.Verificar_Permissao_Enviar_NFCe()

            ' A non-empty list from Validar_Itens shows the faulty items and stops before any
            ' fiscal lookup.
            Dim Itens_Incorretos = Me.Controlador_Movimento.Controlador_Itens.Validar_Itens
            If Itens_Incorretos IsNot Nothing AndAlso Itens_Incorretos.Count > 0 Then
                UC_Movimento_Erro_Item_Nao_Importado.Exibir(Itens_Incorretos, Me.Tela_Raiz, Me.Tela_Em_Si, "Itens incorretos", Retorna_Objeto_Foco_Aba_Atual)
                Return Task.FromResult(0)
            End If

            ' Tem_Erros set to True here means the NFC-e may still be sent and the send screen
            ' opens; False means the note is already done and Erros_Str is shown.
            Dim Tem_Erros As Boolean = False
            Dim Erros_Str As String = "NFCe já foi autorizada."

            ' Loads the fiscal summary for this movement before deciding whether the NFC-e still
            ' needs sending.
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") = False Then Tem_Erros = True

            If Tem_Erros = False Then
                ' Sending is still needed when there is no access key, or when there is a key but
                ' neither an authorization nor a denial protocol; for example, a key with an empty
                ' authorization and a filled denial protocol leads to the "already authorized"
                ' dialog.
                If Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Chave_Acesso = "" Or
                    (Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Chave_Acesso <> "" And
                     Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Protocolo_Autorizacao = "" And
                     Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Protocolo_Denegado = "") Then
                    Tem_Erros = True
                End If
            End If

            'Erros Tratados.
            If Tem_Erros = True Then
                ' The popup is hosted on this screen's own root unless the shortcut screen is
                ' shown inside it.
                Dim Tela_Raiz_Popup = Me.Tela_Raiz
                Dim Tela_Em_Si_Popup = Me.Tela_Em_Si


                ' When Tela_Atalho is a child of this screen's root, the send screen opens on the
                ' shortcut's root so it appears over that screen.
                If Tela_Atalho IsNot Nothing Then
                    If Me.Tela_Raiz.Children.Contains(Tela_Atalho) Then
                        Tela_Raiz_Popup = Tela_Atalho.Tela_Raiz
                        Tela_Em_Si_Popup = Tela_Atalho.Tela_Em_Si
                    End If
                End If

                'abre a tela para o envio da NFC-e.
                Dim Tela_Enviar As Tela_Enviar_NFe = Me.Instancia_Tela_Enviar_NFCe(Tela_Raiz_Popup, Tela_Em_Si_Popup)
                Tela_Enviar.Titulo.Text = "Enviar NFC-e"
                ' The send screen works on the movement's NFe controller, whose message and error
                ' list are cleared next.
                Tela_Enviar.Controlador = Me.Controlador_Movimento.Controlador_Movimento_NFe
                ' Clears text and errors left from a previous send, so the new screen does not
                ' show them.
                Me.Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = String.Empty
                'ao mudar o envio de nota defecionando não pode manter a msg.
                Me.Controlador_Movimento.Controlador_Movimento_NFe.Lista_Erros.Clear()
                ' Completes the task with Nothing when the note was authorized and with 0
                ' otherwise, so an awaiting caller can tell the two apart.
                AddHandler Tela_Enviar.Fechou_tela, Sub()
                                                        If Tela_Enviar.Nota_Autorizada Then
                                                            ncf.SetResult(Nothing)
                                                        Else
                                                            ncf.SetResult(0)
                                                        End If
                                                    End Sub

                ' Removing before adding keeps a single subscription, so repeated sends print the
                ' DANFE once per event and not once per send.
                RemoveHandler Me.Controlador_Movimento.Controlador_Movimento_NFe.Processar_Impressao_Danfe, AddressOf Controlador_Movimento_NFe_Processar_Impressao_Danfe
                AddHandler Me.Controlador_Movimento.Controlador_Movimento_NFe.Processar_Impressao_Danfe, AddressOf Controlador_Movimento_NFe_Processar_Impressao_Danfe

                ' The task stays pending while this screen is open.
                Exibir_Tela(Tela_Enviar, Tela_Raiz_Popup, Tela_Em_Si_Popup, True, 300, 0)
            Else
                ' The already-authorized dialog completes the task with 0 from its callback.
                Me.Exibir_Dialogo("Atenção", Erros_Str, Nothing, False, Sub() ncf.SetResult(0))
            End If

            ' Returned for both the send-screen path and the already-authorized path; it completes
            ' later from the callbacks above.
            Return ncf.Task

        Catch ex As Exception
            ' The error dialog completes the task with 0 when dismissed, so awaiting callers never
            ' hang on an exception.
            Me.Exibir_Dialogo("Atenção", ex.Message, Nothing, False, Sub() ncf.SetResult(0))
            Return ncf.Task
        End Try
    End Function

    ''' <summary>
    ''' The button and Chamar_Enviar_NFCe do not wait for the returned task.
    ''' </summary>
    Public Sub B_NFCe_MouseUp() Handles B_NFCe.MouseUp
        Me.Enviar_NFCe()
    End Sub

    ''' <summary>
    ''' Faz a chamada do processo de geração do DANFE
    ''' </summary>
    Private Sub Controlador_Movimento_NFe_Processar_Impressao_Danfe()
        ' Runs when the NFe controller raises Processar_Impressao_Danfe during a send; its outcome
        ' is written to Mensagem, which the send screen's controller holds.
        Try
            'gera o danfe conforme a identificação 
            Dim classe_danfe = Me.Instancia_Classe_Danfe
            ' Passes this movement's Ordem as a one-element array and True, unlike the plain DANFE
            ' button, which passes neither.
            classe_danfe.Abrir_Danfe(Me.Controlador_Movimento.Controlador_Movimento_NFe, Enumerador.Movimento.Identificacao_Documento.NFCe, {Me.Controlador_Movimento.Linha.Ordem}, True)
            ' Mensagem is set only after Abrir_Danfe returns without an exception.
            Me.Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe Impresso."
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO, "Imprimiu DANFE NFCe ")

        Catch ex As Exception
            ' A failed print is recorded in Mensagem and also shown in a modal dialog.
            Me.Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = "Danfe não Impresso."
            Dialogo_Modal.Mostrar("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub
    ''' <summary>
    ''' Queries the NFC-e status; it needs a saved movement, an emission type other than offline
    ''' contingency, and an existing model 65 document.
    ''' </summary>
    Private Sub B_NFCe_Consultar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFCe_Consultar.MouseUp
        If Controlador_Movimento.Linha_Nova = True Then
            Me.Exibir_Dialogo("Atenção", "Encontre ou grave uma " + Me.Controlador_Movimento.Entrada_Saida + ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        ' The emission type comes from the current branch's settings, not from the note, so every
        ' NFC-e query is blocked while that branch is set to offline contingency.
        If Ambiente.Filial_Atual.Instancia.NFCe_Tipo_Emissao = Enumerador.Movimento.NFe.NFe_Tipo_Emissao.Contingencia_OffLine Then
            Me.Exibir_Dialogo("Atenção", "Não é possível consultar uma NFC-e em Contigência Offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            Dim Tela_Consult_NFe As Tela_Consult_NFe

            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            ' Only the existence of the model 65 document is checked here; a summary with
            ' Tipo_Documento "T" still reaches the query screen.
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") = False Then
                Exibir_Dialogo("Atenção", "NFCe não emitida.")
                Exit Sub
            End If
            ' The query screen is built for NFC-e and shares the movement's NFe controller.
            Tela_Consult_NFe = New Tela_Consult_NFe(Tela_Raiz, Tela_Em_Si, Enumerador.Movimento.Identificacao_Documento.NFCe)
            Tela_Consult_NFe.Titulo.Text = "Consultar NFC-e"
            Tela_Consult_NFe.Controlador = Controlador_Movimento.Controlador_Movimento_NFe

            ' QueryReceiptAuthorizationAlt is passed as the delegate argument of Exibir_Tela.
            Exibir_Tela(Tela_Consult_NFe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf QueryReceiptAuthorizationAlt)
            Grava_Log_V2(S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRESSAO_VISUALIZACAO, "Consultou NFCe")
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

#Region "Fiscal menu entries shared with the checkout"
    ''' <summary>
    ''' The NF-e and NFC-e XML exports and the NFC-e cancellation are the sale screens' shared routines
    ''' (Modulo_Movimento_Saida), as on the checkout.
    ''' </summary>
    Private Sub B_NFe_Exportar_XML_Suporte_MouseUp() Handles B_NFe_Exportar_XML_Suporte.MouseUp
        ' Each export entry differs only in the identification (NFe or NFCe) and in the Tipo_XML
        ' value passed to the shared routine.
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFe, Enumerador.Movimento.NFe.Tipo_XML.XML_Suporte)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_MouseUp() Handles B_NFe_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFe, Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_Cancelamento_MouseUp() Handles B_NFe_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFe, Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao_Cancelamento)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_Carta_Correcao_MouseUp() Handles B_NFe_Exportar_XML_Distribuicao_Carta_Correcao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFe, Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao_Carta_Correcao)
    End Sub

    Private Sub B_NFCe_Exportar_XML_Suporte_MouseUp() Handles B_NFCe_Exportar_XML_Suporte.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFCe, Enumerador.Movimento.NFe.Tipo_XML.XML_Suporte)
    End Sub

    Private Sub B_NFCe_Exportar_XML_Distribuicao_MouseUp() Handles B_NFCe_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFCe, Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao)
    End Sub

    Private Sub B_NFCe_Exportar_XML_Distribuicao_Cancelamento_MouseUp() Handles B_NFCe_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Enumerador.Movimento.Identificacao_Documento.NFCe, Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao_Cancelamento)
    End Sub

    ''' <summary>
    ''' The NFC-e cancellation reuses this screen's NF-e cancel permission check, passed as a
    ''' delegate to the shared routine.
    ''' </summary>
    Private Sub B_NFCe_Cancelar_MouseUp() Handles B_NFCe_Cancelar.MouseUp
        Modulo_Movimento_Saida.Cancelar_NFCe(Me, Controlador_Movimento, AddressOf Verificar_Permissao_Cancelar_NFe)
    End Sub
#End Region

#End Region

#Region "Variáveis Componentes"

#End Region
End Class
