' Handles the NFe and NFC-e buttons of the outgoing-movement screen: query, cancel, correction
' letter, DANFE, e-mail and sending the NFC-e. Nearly every handler first reloads the fiscal
' documents of the current movement with Controlador_Documentos_Fiscais.Pesquisar(Linha.Ordem). It
' then decides from Tem_Documento, Resumo_Documento and the Exportada flag whether the action may
' go on. Model "55" is checked for NFe and "65" for NFC-e, matching the messages shown. The
' handlers share Controlador_Movimento and its sub-controllers, and they configure those before
' building the child screen that Exibir_Tela opens. Enviar_NFCe returns a Task that finishes only
' when its screen or dialog is closed.
Imports S9_Classe_Dados.Util
Imports System.ComponentModel
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRioControls.MultiColumnComboBox
Imports JaltaRioControls
Imports S9_Funcoes.Animacoes
Imports System.Threading.Tasks

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements S9_Classes.ITEF_Envio_Nota

#Region "NFE"

    ''' <summary>
    ''' Opens the NFe query screen for the current movement, after checking that a saved movement
    ''' exists and that its NFe was issued and not exported.
    ''' </summary>
    Private Sub B_NFe_Consultar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Consultar.MouseUp
        ' An Ordem of 0 means no movement has been found or saved yet, as the message says, so
        ' there is nothing to look up fiscal documents for.
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            ' Pesquisar must run first, because Tem_Documento, Resumo_Documento and Linha below
            ' read what it loads; without it the checks would see data from an earlier movement.
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            ' OrElse short-circuits, so Resumo_Documento("55") is read only when a model 55
            ' document exists. A summary whose Tipo_Documento is "T" is treated the same as no
            ' NFe.
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                Exibir_Dialogo("Atenção", "NFe não emitida.")
                Exit Sub
            End If
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada Then
                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbCrLf & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Else
                ' The query screen works on Controlador_Movimento_NFe, and
                ' QueryNFeReceiptAuthorization is passed to Exibir_Tela as the delegate argument.
                Dim _Tela As New S9_Telas.Tela_Consult_NFe(Me.Tela_Raiz, Me.Tela_Em_Si, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
                _Tela.Controlador = Controlador_Movimento.Controlador_Movimento_NFe
                Exibir_Tela(_Tela, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, AddressOf QueryNFeReceiptAuthorization, Nothing, True, Nothing)
            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Cancels an authorized NFe through the event screen. It is refused when no movement is saved
    ''' or when the database runs offline, and both checks happen before any lookup.
    ''' </summary>
    Private Sub B_NFe_Cancelar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Cancelar.MouseUp
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível cancelar uma NF-e quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            ' This runs after Pesquisar and before the existence check. An exception from it is
            ' caught below and shown as a dialog, and the cancellation does not go on.
            Verificar_Permissao_Cancelar_NFe()
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                Exibir_Dialogo("Atenção", "NFe não emitida.")
                Exit Sub
            End If
            Dim Resumo_NFe As S9_Classe_Dados.Movimento_Documentos_Fiscais = Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55")
            ' An empty authorization protocol means the NFe was never authorized, so there is
            ' nothing to cancel.
            If Resumo_NFe.Protocolo_Autorizacao = "" Then
                Exibir_Dialogo("Atenção", "Não é possível cancelar uma NFe não autorizada.")
                Exit Sub
            ElseIf Resumo_NFe.Exportada Then
                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbCrLf & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Else
                ' The event controller gets the event type and the movement controller before
                ' Tela_Cancelar_NFe is built, so the screen starts with a configured cancellation
                ' event.
                Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Tipo_Evento = S9_Ambiente.Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento
                Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Controlador_Movimento = Controlador_Movimento
                Dim _Tela As New S9_Telas.Tela_Cancelar_NFe(Controlador_Movimento, Tela_Raiz, Tela_Em_Si, S9_Ambiente.Enumerador.Movimento.NFe.Tipo_Evento.Cancelamento)
                Exibir_Tela(_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf FindNFeByIdentification, Nothing, True, Nothing)
            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a correction letter. It uses the same guards as cancellation, plus a per-employee
    ''' permission read from the movement's outgoing-permission object.
    ''' </summary>
    Private Sub B_NFe_Carta_Correcao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Carta_Correcao.MouseUp
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine Then
            Exibir_Dialogo("Atenção", "Não será possível enviar carta de correção de uma NF-e quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        Try
            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
                Exibir_Dialogo("Atenção", "NFe não emitida.")
                Exit Sub
            ElseIf Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada Then
                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbCrLf & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Else
                ' Tipo_Evento is set to Emissao_Carta before the permission check below, so it
                ' stays changed even when the employee is refused.
                Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Tipo_Evento = S9_Ambiente.Enumerador.Movimento.NFe.Tipo_Evento.Emissao_Carta
                Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Controlador_Movimento = Controlador_Movimento
                ' DirectCast requires Permissoes_Movimento to be a
                ' Classe_Movimento_Saidas_Permissoes_Func; any other type throws, and the Catch
                ' shows the message.
                If Not DirectCast(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Classe_Movimento_Saidas_Permissoes_Func).VENDAS_PODE_NFE_CARTA_CORRECAO() Then
                    Exibir_Dialogo("Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar enviar carta de correção.", Retorna_Objeto_Foco_Aba_Atual)
                    Exit Sub
                End If

                Dim _Tela As New S9_Telas.Tela_NFe_Carta_Correcao(Controlador_Movimento, Tela_Raiz, Tela_Em_Si, S9_Ambiente.Enumerador.Movimento.NFe.Tipo_Evento.Emissao_Carta)
                Exibir_Tela(_Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf FindNFeByIdentificationAgain, Nothing, True, Nothing)
            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the NFe DANFE only for an NFe that was issued and not exported. Only the Abrir_Danfe
    ''' call is inside the Try.
    ''' </summary>
    Private Sub B_NFe_Danfe_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Danfe.MouseUp
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Tipo_Documento = "T" Then
            Exibir_Dialogo("Atenção", "NFe não emitida.")
            Exit Sub
        ElseIf Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbCrLf & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Exit Sub
        End If
        Try
            Dim Danfe_RPT As New S9_Classes.Classe_Danfe
            ' The DANFE is built from Controlador_Movimento_NFe with the NFe identification. The
            ' NFC-e button passes the NFC-e identification to the same class.
            Danfe_RPT.Abrir_Danfe(Controlador_Movimento.Controlador_Movimento_NFe, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    Private Sub B_NFe_Email_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFe_Email.MouseUp
        Enviar_Email_NFe_NFce(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
    End Sub

    ''' <summary>
    ''' Shared by the NFe and NFC-e e-mail buttons, with Identificacao choosing the document. The
    ''' feature needs Habilita_Corporate_Plus; otherwise only the message at the end appears.
    ''' </summary>
    Protected Sub Enviar_Email_NFe_NFce(Identificacao As S9_Ambiente.Enumerador.Movimento.Identificacao_Documento)
        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus Then
            ' Acha1 loads the NFe row for this Ordem and identification. It becomes
            ' Item_Selecionado so the e-mail screen works on that row.
            Controlador_Movimento.Controlador_Movimento_NFe.Acha1(Controlador_Movimento.Linha.Ordem, Identificacao)
            Controlador_Movimento.Controlador_Movimento_NFe.Item_Selecionado = Controlador_Movimento.Controlador_Movimento_NFe.Linha
            ' IsNullOrEmpty covers both null and "", so a row without an authorization protocol
            ' cannot be e-mailed.
            If String.IsNullOrEmpty(Controlador_Movimento.Controlador_Movimento_NFe.Linha.Protocolo_Autorizacao) Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.", Objeto_Foco:=B_Email)
            Else
                Dim _Tela As New UC_Movimento_Enviar_Email_NFe(Tela_Raiz, Tela_Em_Si, Controlador_Movimento.Controlador_Movimento_NFe, Identificacao)
                Exibir_Tela(_Tela, Tela_Raiz, Tela_Em_Si)
                ' Logs the opening of the e-mail screen with the enum name of the identification
                ' (for example NFe) and the note number.
                Grava_Log_V2(S9_Classe_Dados.Util.LOG.[Enum].Acao_INTERMEDIARIO.Enviou_Email, String.Format("Abriu a tela de envio da {0} por email. Número: {1}", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Identificacao), Controlador_Movimento.Controlador_Movimento_NFe.Linha.Numero), True, True)
            End If
        Else
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Objeto_Foco:=B_Email)
        End If
    End Sub
#End Region

#Region "NFCE"
    ''' <summary>
    ''' Mirrors the NFe DANFE handler for model "65" and also logs the opening after Abrir_Danfe
    ''' returns without error.
    ''' </summary>
    Private Sub B_NFCe_Danfe_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFCe_Danfe.MouseUp
        Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
        If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Tipo_Documento = "T" Then
            Exibir_Dialogo("Atenção", "NFCe não emitida.")
            Exit Sub
        ElseIf Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Exportada Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFCe foi exportada para ser enviada por um programa externo e não deve ser alterada pelo Shop Control." & vbCrLf & "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_NFe)
            Exit Sub
        End If
        Try
            Dim Danfe_RPT As New S9_Classes.Classe_Danfe
            Danfe_RPT.Abrir_Danfe(Controlador_Movimento.Controlador_Movimento_NFe, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)
            Grava_Log_V2(S9_Classe_Dados.Util.LOG.[Enum].Acao_INTERMEDIARIO.Exportou, "Abriu o DANFE da NFCe")
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empty here, so NFC-e sending goes on unless a derived class overrides it. An exception from
    ''' an override ends up in the Catch of Enviar_NFCe.
    ''' </summary>
    Protected Overridable Sub Verificar_Permissao_Enviar_NFCe()

    End Sub

    Private Sub B_NFCe_Email_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_NFCe_Email.MouseUp
        Enviar_Email_NFe_NFce(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)
    End Sub

    ''' <summary>
    ''' The public entry point and the ITela_Movimento.Enviar_NFCe implementation both go through
    ''' B_NFCe_MouseUp, so every caller gets the same guards.
    ''' </summary>
    Public Sub Chamar_Enviar_NFCe()
        B_NFCe_MouseUp()
    End Sub

    Private Sub Enviar_NFCe_ITELA_MOVIMENTO() Implements ITela_Movimento.Enviar_NFCe
        Chamar_Enviar_NFCe()
    End Sub

    ''' <summary>
    ''' VB relaxed delegates let this parameterless method handle MouseUp. The Task returned by
    ''' Enviar_NFCe is discarded here.
    ''' </summary>
    Public Sub B_NFCe_MouseUp() Handles B_NFCe.MouseUp
        Enviar_NFCe()
    End Sub

    ''' <summary>
    ''' Returns an already completed Task when a guard or validation fails. Otherwise it returns the
    ''' TaskCompletionSource task, which completes when the send screen closes or a dialog callback
    ''' fires.
    ''' </summary>
    Private Function Enviar_NFCe() As Task
        Dim Tarefa_NFCe As New TaskCompletionSource(Of Object)
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Return Task.FromResult(0)
        ElseIf S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine AndAlso Not Controlador_Movimento.Linha.Alteracoes_Offline Then
            Exibir_Dialogo("Atenção", "Essa " & Controlador_Movimento.Entrada_Saida & " já foi sincronizada para a base online, não será possível enviar a NFC-e.", Retorna_Objeto_Foco_Aba_Atual)
            Return Task.FromResult(0)
        End If

        Try
            Verificar_Permissao_Enviar_NFCe()

            ' Item validation runs before any fiscal lookup. A non-empty error list is shown on
            ' its own screen and stops the send.
            Dim Erros_Validacao = Controlador_Movimento.Controlador_Itens.Validar_Itens
            If Not Erros_Validacao Is Nothing AndAlso Erros_Validacao.Count > 0 Then
                S9_Telas.UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros_Validacao, Tela_Raiz, Tela_Em_Si, "Itens incorretos", Retorna_Objeto_Foco_Aba_Atual)
                Return Task.FromResult(0)
            End If

            ' Pode_Enviar starts false and Mensagem holds the refusal text used when neither rule
            ' below turns it true.
            Dim Pode_Enviar As Boolean = False
            Dim Mensagem As String = "NFCe já foi autorizada."

            Controlador_Movimento.Controlador_Documentos_Fiscais.Pesquisar(Controlador_Movimento.Linha.Ordem)
            ' With no model 65 document at all, a first send is allowed.
            If Not Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("65") Then
                Pode_Enviar = True
            End If

            ' Only reached when a document exists. Or and And do not short-circuit, so every
            ' Resumo_Documento call is evaluated. Example: Chave_Acesso "" allows a send; a key
            ' with both protocols "" allows a resend; a key with an authorization protocol leaves
            ' Pode_Enviar false and shows Mensagem.
            If Not Pode_Enviar AndAlso (Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Chave_Acesso = "" Or (Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Chave_Acesso <> "" _
                                         And Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Protocolo_Autorizacao = "" _
                                         And Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("65").Protocolo_Denegado = "")) Then
                Pode_Enviar = True
            End If

            If Pode_Enviar Then
                Dim Container_Raiz As System.Windows.Controls.Grid = Tela_Raiz
                Dim Container_Em_Si As System.Windows.Controls.Grid = Tela_Em_Si
                ' When the shortcut screen Tela_Atalho is currently a child of Tela_Raiz, the send
                ' screen opens inside that screen's containers instead of this screen's.
                If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
                    Container_Raiz = Tela_Atalho.Tela_Raiz
                    Container_Em_Si = Tela_Atalho.Tela_Em_Si
                End If
                Dim Movimento_NFCe As New S9_Telas.Tela_Enviar_NFe(Container_Raiz, Container_Em_Si, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe)
                Movimento_NFCe.Titulo.Text = "Enviar NFC-e"
                Movimento_NFCe.Controlador = Controlador_Movimento.Controlador_Movimento_NFe
                ' Clears the message and error list so results from an earlier attempt do not
                ' appear in the new screen.
                Controlador_Movimento.Controlador_Movimento_NFe.Mensagem = String.Empty
                Controlador_Movimento.Controlador_Movimento_NFe.Lista_Erros.Clear()
                ' Closing the send screen completes the Task that Enviar_NFCe returned.
                AddHandler Movimento_NFCe.Fechou_tela, Sub() Tarefa_NFCe.SetResult(Nothing)
                ' Removing before adding keeps a single subscription. Otherwise each repeated send
                ' would add another one and run the DANFE handler once per earlier send.
                RemoveHandler Controlador_Movimento.Controlador_Movimento_NFe.Processar_Impressao_Danfe, AddressOf Controlador_Movimento_NFe_Processar_Impressao_Danfe
                AddHandler Controlador_Movimento.Controlador_Movimento_NFe.Processar_Impressao_Danfe, AddressOf Controlador_Movimento_NFe_Processar_Impressao_Danfe

                Exibir_Tela(Movimento_NFCe, Container_Raiz, Container_Em_Si)
            Else
                ' The dialog callback completes the Task, so waiting callers continue only after
                ' the message is dismissed.
                Exibir_Dialogo("Atenção", Mensagem, Retorno_Foco:=Nothing, Callback:=Sub() Tarefa_NFCe.SetResult(Nothing))
            End If
        Catch ex As Exception
            ' Exceptions from the permission hook, validation or lookups are shown here, and
            ' dismissing the dialog completes the Task.
            Exibir_Dialogo("Atenção", ex.Message, Callback:=Sub() Tarefa_NFCe.SetResult(Nothing))
        End Try

        Return Tarefa_NFCe.Task
    End Function

    ''' <summary>
    ''' Another empty overridable hook. Nothing in this class calls it.
    ''' </summary>
    Protected Overridable Sub Verificar_Permissao_Enviar_SAT()

    End Sub
#End Region

End Class
