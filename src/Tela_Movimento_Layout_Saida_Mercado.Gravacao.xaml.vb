' Handles the save flow of a sales screen, plus the buttons that export a sale's NF-e and NFC-e
' XML. The save button runs Iniciar_Gravacao, which checks the user's permission, shows a waiting
' indicator and sets _Iniciado_Gravacao so a second save cannot start. Only then does it start
' Balao_Gravar. That balloon's success check calls Realiza_Gravacao, which awaits
' Realiza_GravacaoAsync: pre-save checks, offline sync, balloons, TEF, then stock and finance
' effecting. _Iniciado_Gravacao and _Espera_Gravacao are cleared by Finalizar_Espera_Gravacao. On
' success, Finalizou_Realiza_Gravacao runs the post-save steps, and each step must call
' e.Chamar_Proxima, often only after a dialog or screen closes, or the chain stops there.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Ambiente.Enumerador.Movimento.Configuracao
Imports S9_Ambiente.Enumerador.Movimento.Configuracao.Saida
Imports S9_Classe_Dados
Imports JaltaRioControls.Letreiro
Imports S9_Classes
Imports S9_Excecao.Tratamento_Excecao
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Utilidades
Imports S9_Utilitarios_Dados.Seguranca
Imports S9_Classes.Classe_NFe.NFe_203
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes.Utilidades
Imports JaltaRio_Funcoes
Imports S9_Classes.Classe_Email
Imports System.Threading.Tasks

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Properties"

#End Region

#Region "Atributos"

#End Region


#Region "Funções"

#Region "Exportar XML NFe"

    ''' <summary>
    ''' The XML exports of the sale's NF-e and NFC-e are the sale screens' shared routine (Modulo_Movimento_Saida).
    ''' </summary>
    Private Sub B_NFCe_Exportar_XML_Suporte_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_NFCe_Exportar_XML_Suporte.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFCe, Tipo_XML.XML_Suporte)
    End Sub

    ''' <summary>
    ''' Unlike the other export handlers, this one and the next declare no parameters, which a
    ''' Handles clause accepts in Visual Basic. They behave the same way.
    ''' </summary>
    Private Sub B_NFCe_Exportar_XML_Distribuicao_MouseUp() Handles B_NFCe_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFCe, Tipo_XML.XML_Distribuicao)
    End Sub

    Private Sub B_NFCe_Exportar_XML_Distribuicao_Cancelamento_MouseUp() Handles B_NFCe_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFCe, Tipo_XML.XML_Distribuicao_Cancelamento)
    End Sub

    Private Sub B_NFe_Exportar_XML_Suporte_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_NFe_Exportar_XML_Suporte.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFe, Tipo_XML.XML_Suporte)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_Cancelamento_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_NFe_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFe, Tipo_XML.XML_Distribuicao_Cancelamento)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_NFe_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFe, Tipo_XML.XML_Distribuicao)
    End Sub

    Private Sub B_NFe_Exportar_XML_Distribuicao_Carta_Correcao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_NFe_Exportar_XML_Distribuicao_Carta_Correcao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_Nota(Me, Controlador_Movimento, Identificacao_Documento.NFe, Tipo_XML.XML_Distribuicao_Carta_Correcao)
    End Sub

    ''' <summary>
    ''' Returns False while a save is already under way, so repeated clicks cannot start two saves.
    ''' The security check asks for Incluir when Linha.Ordem is 0, meaning the movement is not
    ''' stored yet, and for Alterar otherwise. Only after it passes is the circular waiting
    ''' indicator shown and the flag set. The flag stays set until Finalizar_Espera_Gravacao clears
    ''' it.
    ''' </summary>
    Private Function Iniciar_Gravacao() As Boolean
        If _Iniciado_Gravacao Then Return False

        Verifica_Conexao_Base_Dados()

        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela_Seguranca, If(Controlador_Movimento.Linha.Ordem = 0, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Incluir, S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then
            ' On refusal, hides whatever waiting indicator the field still holds and drops it. The
            ' flag is left unset, so a later click can try again.
            Ocultar_Tela(_Espera_Gravacao, 300, 0, True, Sub() _Espera_Gravacao.Fechado = True, False, Nothing)
            _Espera_Gravacao = Nothing
            Return False
        End If

        _Espera_Gravacao = New S9_Funcoes.Espera_Circular
        Exibir_Tela(_Espera_Gravacao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        _Iniciado_Gravacao = True

        Return True
    End Function

    ''' <summary>
    ''' The balloon starts only if Iniciar_Gravacao accepted the save. The save itself runs when the
    ''' balloon raises Verifica_Sucesso.
    ''' </summary>
    Protected Sub B_Gravar_MouseUp()
        If Iniciar_Gravacao() Then
            Balao_Gravar.Iniciar()
        End If
    End Sub

    Private Sub Balao_Gravar_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Gravar.Verifica_Sucesso
        ' Asks the balloon to cancel its animations before the save runs, so the save flow
        ' controls what the screen shows from here on.
        e.Cancelar_Animacoes = True

        Realiza_Gravacao()
    End Sub


    ''' <summary>
    ''' Warns only when all three hold: finance is not yet effected, the payment forms were changed,
    ''' and the employee may not save payment forms. The dialog's close callback calls
    ''' Chamar_Proxima, so the next step waits until the dialog is dismissed.
    ''' </summary>
    Protected Sub Pos_Gravacao_Verifica_Permissao(e As Chamadas_Assincronas_Args)
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro AndAlso
               Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Ocorreu_Alteracao AndAlso Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_GRAVAR_FORMA_PAGTO(False, Nothing) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "As formas de recebimento não foram gravadas pois o funcionário atual não possui permissão para isso.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Retorna_Objeto_Foco_Aba_Atual, Sub() e.Chamar_Proxima(), "", TextAlignment.Center, False, True, False)
        Else
            e.Chamar_Proxima()
        End If
    End Sub

    Protected Overridable Sub Pos_Gravacao_Aviso_Carga_Tributaria(e As Chamadas_Assincronas_Args)

        ' Runs only for sale operations, and only while the temporary notice for tax burden is
        ' still enabled for this function.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo = Ler_Codigo(Operacao_Saida.Venda) AndAlso
            Classe_Avisos_Temporarios_Funcionarios.Exibir_Funcao(Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Carga_Tributaria) Then

            Dim Itens_Sem_Carga_Tributaria = Controlador_Movimento_Tela_Saida.Verificar_Itens_Sem_Carga_Tributaria

            Dim Mensagem As String = "Alguns produtos lançados estão sem Carga Tributária configurada." & vbNewLine &
                            "Verifique a aba Impostos no Cadastro de Produtos." & vbNewLine & vbNewLine

            ' The message lists one product per line under the two fixed lines. It is built even
            ' when the list is empty, but it is then never shown.
            Mensagem &= String.Join(vbNewLine, Itens_Sem_Carga_Tributaria)

            If Itens_Sem_Carga_Tributaria.Count > 0 Then
                Dim t As New Tela_Aviso_Temporario_Funcionario("Produtos sem Carga Tributária", Mensagem, Classe_Avisos_Temporarios_Funcionarios.Avisos_Funcoes.Carga_Tributaria, True)

                ' The handler is attached before the notice is shown, so closing the notice
                ' resumes the chain. Exit Sub keeps the final Chamar_Proxima from running the next
                ' step early.
                AddHandler t.Fechou, Sub() e.Chamar_Proxima()
                Exibir_Tela(t, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                Exit Sub
            End If
        End If

        e.Chamar_Proxima()
    End Sub

    ''' <summary>
    ''' Acao_Apos_Ticket is set first so the ticket routines can resume the chain when they finish.
    ''' There are two cases. Finance not yet effected, with auto print on save but not on receipt.
    ''' Or finance effected, with auto print on receipt. Every other combination goes straight to
    ''' the next step.
    ''' </summary>
    Protected Overridable Sub Pos_Gravacao_Impressao_Ticket(e As Chamadas_Assincronas_Args)
        Dim Efetivado_Financeiro = Controlador_Movimento.Linha.Efetivado_Financeiro

        Acao_Apos_Ticket = Sub() e.Chamar_Proxima()

        If Not Efetivado_Financeiro AndAlso Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_GRAVAR AndAlso
           Not Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_RECEBER Then

            ' A choose-layout setting, or a fixed-layout setting whose layout order is 0, opens
            ' the ticket layout picker via B_Ticket_MouseUp.
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_ESCOLHER OrElse
               (Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_FIXO AndAlso
                Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR = 0) Then

                B_Ticket_MouseUp()


            ElseIf Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_GRAVAR_FIXO Then
                ' When the permission check fails, the dialog's close callback continues the chain
                ' without printing.
                If Not Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") Then
                    Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.", Retorna_Objeto_Foco_Aba_Atual, False, Sub() e.Chamar_Proxima())
                    Exit Sub
                End If

                ' With a fixed layout, picks the layout whose Ordem equals the configured order
                ' and passes it as a one-element list, as if chosen in the search. FirstOrDefault
                ' gives Nothing when no layout matches, and the list then holds that single
                ' Nothing.
                Dim layouts = {Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.Lista_Layout_Configuravel_Ticket.FirstOrDefault(Function(R) R.Ordem = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_GRAVAR)}

                Dim layouts_l = layouts.ToList
                Busca_Basico_Ticket_Selecionou_Entidade(layouts_l)

            Else

                e.Chamar_Proxima()

            End If

        ElseIf Efetivado_Financeiro AndAlso Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_RECEBER Then
            ' Same choice as in the save branch, but using the receipt settings and
            ' ORDEM_LAYOUT_FIXO_RECEBER.
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_ESCOLHER OrElse
            (Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_FIXO AndAlso
             Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER = 0) Then

                B_Ticket_MouseUp()

            ElseIf Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_RECEBER_FIXO Then
                If Not Controlador_Movimento.Permissoes_Movimento.PODE_IMPRIMIR_TICKET("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.") Then
                    Exibir_Dialogo("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para imprimir Ticket.", Retorna_Objeto_Foco_Aba_Atual, False, Sub() e.Chamar_Proxima())
                    Exit Sub
                End If

                Dim layouts = {Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.Lista_Layout_Configuravel_Ticket.FirstOrDefault(Function(R) R.Ordem = Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.ORDEM_LAYOUT_FIXO_RECEBER)}

                Dim layouts_l = layouts.ToList
                Busca_Basico_Ticket_Selecionou_Entidade(layouts_l)


            Else

                e.Chamar_Proxima()

            End If
        Else

            e.Chamar_Proxima()

        End If
    End Sub

    ''' <summary>
    ''' The shortcut screen is shown in two cases. First, the moment is "after effecting finance",
    ''' finance is effected, and the screen is not cleared after receipt. Second, the moment is
    ''' "after receive" and finance is not effected. Example: moment Exibir_Apos_Receber with
    ''' Efetivado_Financeiro False fails the first test and also the ElseIf test, so the screen is
    ''' shown.
    ''' </summary>
    Protected Overridable Sub Pos_Gravacao_Exibir_Tela_Atalho(e As Chamadas_Assincronas_Args)
        Dim Efetivado_Financeiro = Controlador_Movimento.Linha.Efetivado_Financeiro

        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.MOMENTO_EXIBIR_TELA_ATALHO = Ler_Codigo(Momento_Exibir_Tela_Atalho.Exibir_Apos_Efetivar_Financeiro) AndAlso
            Efetivado_Financeiro AndAlso Not Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO Then

        ElseIf Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.MOMENTO_EXIBIR_TELA_ATALHO <> Ler_Codigo(Momento_Exibir_Tela_Atalho.Exibir_Apos_Receber) OrElse Efetivado_Financeiro Then
            e.Chamar_Proxima()
            Exit Sub
        End If

        Exibir_Tela_Atalho()

        ' The chain continues only when the shortcut screen raises Fechou_Tela.
        AddHandler Tela_Atalho.Fechou_Tela, Sub() e.Chamar_Proxima()
    End Sub

    Protected Overridable Sub Pos_Gravacao_Chamar_Tela_Inicio(e As Chamadas_Assincronas_Args)
        Dim Efetivado_Financeiro = Controlador_Movimento.Linha.Efetivado_Financeiro

        ' Clears the screen only after a receipt that effected finance, when configured to do so.
        ' The chain continues either way.
        If Efetivado_Financeiro AndAlso Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.LIMPAR_APOS_RECEBIMENTO Then
            B_Limpar_MouseUp()
        End If

        e.Chamar_Proxima()
    End Sub

    Protected Overridable Sub Pos_Gravacao_Chamar_Tela_Limpar_Tela(e As Chamadas_Assincronas_Args)
        Dim Efetivado_Financeiro = Controlador_Movimento.Linha.Efetivado_Financeiro
        Dim Efetivado_Estoque = Controlador_Movimento.Linha.Efetivado_Estoque

        ' The countdown is shown only when neither stock nor finance is effected. Reaching the
        ' limit and cancelling both resume the chain, so the next steps run in either case.
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.MOSTRAR_CONTAGEM_REGRESSIVA AndAlso
            Not (Efetivado_Financeiro OrElse Efetivado_Estoque) Then
            Dim Tela As New Tela_Contagem_Regressiva_Limpar_Movimento(Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.QTDE_CONTAGEM_REGRESSIVA)

            AddHandler Tela.Limite_Atingido, Sub() e.Chamar_Proxima()

            AddHandler Tela.Cancelou, Sub() e.Chamar_Proxima()

            Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Else

            e.Chamar_Proxima()
        End If
    End Sub

    ''' <summary>
    ''' The steps are added in running order, each handing over with e.Chamar_Proxima. The countdown
    ''' step comes before the clear-after-receipt step, and focusing the current tab is last.
    ''' Derived screens can override this to change the list.
    ''' </summary>
    Protected Overridable Function Criar_Lista_Chamadas_Pos_Gravacao() As Lista_Chamadas_Assincronas

        Dim lista As New Lista_Chamadas_Assincronas

        lista.Adicionar(AddressOf Pos_Gravacao_Verifica_Permissao)
        lista.Adicionar(AddressOf Pos_Gravacao_Aviso_Carga_Tributaria)
        lista.Adicionar(AddressOf Pos_Gravacao_Impressao_Ticket)
        lista.Adicionar(AddressOf Pos_Gravacao_Exibir_Tela_Atalho)
        lista.Adicionar(AddressOf Pos_Gravacao_Chamar_Tela_Limpar_Tela)
        lista.Adicionar(AddressOf Pos_Gravacao_Chamar_Tela_Inicio)
        lista.Adicionar(AddressOf RunAsyncFocusCurrentTab)

        Return lista
    End Function

    Protected Overridable Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)

        ' Runs whether or not the save succeeded. Only a successful save starts the post-save
        ' chain.
        Verificar_Permissao_Acesso_Formas_Pagamento()

        If Sucesso Then

            Dim lista = Criar_Lista_Chamadas_Pos_Gravacao()

            lista.Executar()
        End If
    End Sub

    ''' <summary>
    ''' Hook for derived screens, called first in Realiza_GravacaoAsync. The base does nothing.
    ''' </summary>
    Protected Overridable Sub Iniciou_Realiza_Gravacao()
    End Sub

    ''' <summary>
    ''' A derived screen that sets the argument to True makes Realiza_GravacaoAsync return True at
    ''' that point, before the screen is disabled and before offline sync and balloons. The base
    ''' leaves it False.
    ''' </summary>
    Protected Overridable Sub Antes_Chamar_Gravar_Linha(ByRef Continuar As Boolean)
    End Sub


    ''' <summary>
    ''' Async Sub so the balloon handler can start it without waiting. An exception raised anywhere
    ''' in the async chain lands in the Catch. Finalizou_Realiza_Gravacao runs in every case, with
    ''' Sucesso False after an exception, so no post-save step runs.
    ''' </summary>
    Protected Overridable Async Sub Realiza_Gravacao()
        Dim Sucesso As Boolean = False
        Try
            Sucesso = Await Realiza_GravacaoAsync()
        Catch ex As Exception
            ' A save that fails on its way ends as the others do: the screen enabled again, the waiting
            ' indicator closed and another save allowed.
            Me.IsEnabled = True
            Finalizar_Espera_Gravacao()
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
        Finalizou_Realiza_Gravacao(Sucesso)
    End Sub

    Private Function Retornar_Balao_Recebimento_Conforme_Situacao() As JaltaRioControls.JaltaRioBalaoAviso
        ' The receipt balloon is used only when a receipt was started and the operation effects
        ' finance at some moment other than save. Otherwise the save balloon is used.
        If _Iniciado_Receber AndAlso Controlador_Movimento.Controlador_Operacoes.Linha.Momento_Efetiva_Financeiro <> Ler_Codigo(Operacao_Momento_Efetiva_Financeiro.Gravar) Then
            Return Balao_Receber
        Else
            Return Balao_Gravar
        End If
    End Function


    ''' <summary>
    ''' Every exit that returns False must call CallBack_Finalizar first. It closes the waiting
    ''' indicator and clears _Iniciado_Gravacao, and without it Iniciar_Gravacao refuses every later
    ''' save.
    ''' </summary>
    ''' <summary>
    ''' The end step of every save (CallBack_Finalizar): closes the waiting indicator and clears _Iniciado_Gravacao.
    ''' The indicator closed is the one taken here, as the field is cleared before its animation ends.
    ''' </summary>
    Private Sub Finalizar_Espera_Gravacao()
        If _Espera_Gravacao IsNot Nothing Then
            Dim Espera = _Espera_Gravacao
            Ocultar_Tela(Espera, , , True, Sub()
                                               Espera.Fechado = True
                                           End Sub)

            _Espera_Gravacao = Nothing
        End If

        _Iniciado_Gravacao = False

    End Sub

    ''' <summary>
    ''' Each check may end the save by returning False. The order is: pre-save validation, the
    ''' simplified-sale CPF question, quantity changes, the ticket shortcut, offline sync, then the
    ''' balloons. Effecting and saving come only after the balloons and TEF allow it. The final
    ''' result reflects whether the movement line reports an error.
    ''' </summary>
    Private Async Function Realiza_GravacaoAsync() As Task(Of Boolean)
        Iniciou_Realiza_Gravacao()

        Dim CallBack_Finalizar As CallBack_Opcional = AddressOf Finalizar_Espera_Gravacao

        ' Closes the fiscal payment-forms menu before any check runs.
        Close_FormasPagamentoMenuFiscal()

        If Not Antes_Gravar Then
            CallBack_Finalizar()
            Return False
        End If


        Dim Grupo = Ambiente.Parametros.OPFD_OPERACAO_SIMPLIFICADA_CONFIRMAR_QUANDO_TEM_CLIENTE_VINCULADO_E_IGNORAR_CPF_CONSUMIDOR
        ' The question is asked only when the parameter asks for it, the loyalty points or the
        ' note's CPF changed, and the sale has no credit installments. Answering no ends the save.
        If Grupo.PERGUNTAR_AO_GRAVAR_ALTERACAO AndAlso
           (Controlador_Movimento.Controlador_Fidelidade_Fiscal.Houve_Altercao_Pontuacao() OrElse Controlador_Movimento_Tela_Saida.Houve_Alteracao_CPF_Nota()) AndAlso
            Not Controlador_Movimento.Crediario.Controlador_Parcelas.Tem_Parcelas Then

            Dim Sim_ou_Nao =
                    Await S9_Funcoes.Dialogo.Exibir_Pergunta(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                            "Tem certeza que deseja gravar essa venda simplificada sem vincular o CPF?",
                                                            Foco:=Retorna_Objeto_Foco_Aba_Atual,
                                                            II_Texto_Adicional:="Isso fará com que os pontos utilizados e/ou acumulados sejam perdidos.")
            If Not Sim_ou_Nao Then
                CallBack_Finalizar()
                Return False
            End If

        End If

        Dim Houve_Alteracao As Boolean
        Dim Mensagem As String = Nothing

        ' Both values are returned ByRef. A change alone does not stop the save; it also needs a
        ' message.
        Controlador_Movimento.Controlador_Entrada_Saida.Verifica_Alteracao_Quantidade(Houve_Alteracao, Mensagem)

        If Houve_Alteracao AndAlso
            Not String.IsNullOrEmpty(Mensagem) Then
            ' The function returns False at once. The waiting indicator is closed only when the
            ' user dismisses the dialog.
            Exibir_Dialogo("Atenção", Mensagem, Nothing, False, Sub() CallBack_Finalizar())
            Return False
        End If

        'Gravo aqui ao invés do processa interno... Tratamento simplificado já sai da nota
        If Controlador_Movimento.Linha.Gravando_Ticket = True Then
            If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_RECEBER OrElse Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.IMPRIME_TICKET_AUTOMATICO_GRAVAR Then

                Controlador_Movimento.Gravar()
                Controlador_Movimento_Tela_Saida.Gravar_Linhas_Base_Offline()

                Controlador_Movimento.Linha.Gravando_Ticket = False

                CallBack_Finalizar()

                Chamar_Tela_Inicio()

                Exit Function
            Else
                Controlador_Movimento.Linha.Gravando_Ticket = False
            End If
        End If

        ' Awaited before the pre-sale hook, so the balloon has finished before any pre-sale work
        ' starts.
        Await Balao_Finalizou_Async()

        If Controlador_Movimento_Tela_Saida.Controlador_Pre_Venda IsNot Nothing Then

            Await Controlador_Movimento_Tela_Saida.Controlador_Pre_Venda.Antes_Gravar()

        End If

        Dim Definir_Retorno As Boolean = False

        Antes_Chamar_Gravar_Linha(Definir_Retorno)
        If Definir_Retorno Then Return Definir_Retorno

        ' The screen stays disabled through offline sync and the balloons, and is enabled again
        ' once the balloons return.
        Me.IsEnabled = False

        ' Any sync message shows a dialog whose close callback ends the waiting, but the save
        ' still carries on. Only the security-mode message stops it, by logging out.
        Dim retorno = Await Controlador_Movimento_Tela_Saida.Sincronizar_Gravar_Linhas_Pendentes_Base_Offline_Async
        ' Não fez toda sincronização, não tem como garantir o estoque, financeiro, etc...
        If retorno.Mensagens IsNot Nothing AndAlso retorno.Mensagens.Any() Then
            ' Para não criar comando e sincronização com 2 movimentos abertos é interessante deixar gravar cada linha que está aberta.
            Exibir_Dialogo("Atenção", If(retorno.Mensagens.FirstOrDefault IsNot Nothing, retorno.Mensagens.FirstOrDefault.Mensagem, "Base de dados offline..."), Nothing, False, Sub() CallBack_Finalizar())
        End If
        If retorno?.Mensagens IsNot Nothing AndAlso retorno.Mensagens.Any(Function(m) m.CodigoMensagem = E_CodMensagem_Sincronizar.Modo_Seguranca_Pessoas_Alterado) Then
            ' Logout porque o usuário logado na tela movimento pode ter perdido acesso por causa de alteração do modo de segurança.
            Ambiente.LogOut()
            Exit Function
        End If

        Controlador_Movimento_Tela_Saida.Atribui_Message_Movimento_Aberto()

        ' Efetivando_* is set to the opposite of Efetivado_* so the balloons treat whatever is not
        ' yet effected as pending. The values captured on the next two lines, taken before the
        ' balloons run, later decide whether a stock log version is created and whether
        ' Efetiva_GravaAsync is called.
        ' The finance is effected by the receipt, or on F2 when the operation says so and what was received covers the total.
        If Not _Iniciado_Receber Then Prepara_Aba_Financeiro()
        Dim Efetiva_Financeiro = _Iniciado_Receber OrElse Controlador_Movimento.Recebido_Efetiva_Financeiro()
        Controlador_Movimento.Linha.Efetivando_Estoque = Not Controlador_Movimento.Linha.Efetivado_Estoque
        Controlador_Movimento.Linha.Efetivando_Financeiro = Efetiva_Financeiro AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro

        Dim Efetiva_Estoque_Antes_Gravacao = Controlador_Movimento.Linha.Efetivando_Estoque
        Dim Efetiva_Financeiro_Antes_Gravacao = Controlador_Movimento.Linha.Efetivando_Financeiro

        Dim Continuar_Gravacao As Boolean = Await Processa_Baloes_Async()

        ' Recomputed after the balloons, which may have changed the Efetivado_* flags. The copies
        ' taken before the balloons still drive the log version and the effecting step below.
        Controlador_Movimento.Linha.Efetivando_Estoque = Not Controlador_Movimento.Linha.Efetivado_Estoque
        Controlador_Movimento.Linha.Efetivando_Financeiro = Efetiva_Financeiro AndAlso Not Controlador_Movimento.Linha.Efetivado_Financeiro
        Me.IsEnabled = True

        ' Chosen before _Iniciado_Receber is cleared, because the choice depends on that flag.
        Dim BalaoUtilizado = Retornar_Balao_Recebimento_Conforme_Situacao()

        If Not Continuar_Gravacao Then
            CallBack_Finalizar()
            Return False
        End If

        ' Cleared once the balloons accept, so the next save starts as a plain save unless a
        ' receipt is started again.
        _Iniciado_Receber = False

        Dim TEF_Cartao_Credito_Pagamento_Iniciado = Await Iniciar_TEF_Cartao_Credito_Pagamento_Moeda_Digital()
        ' If waiting for the card or digital-currency TEF fails, payment-form access is checked
        ' again and the save ends.
        If Not Await Aguarda_Finalizar_TEF_Cartao_Credito_Pagamento_Moeda_Digital(BalaoUtilizado) Then
            Verificar_Permissao_Acesso_Formas_Pagamento()
            CallBack_Finalizar()
            Return False

        End If

        Dim Houve_Alteracao_Contrato_Vinculado As Boolean = Controlador_Movimento.Houve_Alteracao_Contrato_Financeiro_Vinculado()

        ' A new log version is created only when stock was pending before the balloons ran.
        If Efetiva_Estoque_Antes_Gravacao Then
            ' Versao de Log para Estoque
            Controlador_Movimento.Controlador_Log.Criar_Nova_Versao(2)
        End If

        ' The movement is effected and saved only if at least one of these holds: a TEF was
        ' started, the linked financial contract changed, or stock or finance was pending before
        ' the balloons. Otherwise this step is skipped.
        If TEF_Cartao_Credito_Pagamento_Iniciado OrElse
         Houve_Alteracao_Contrato_Vinculado OrElse
         Efetiva_Estoque_Antes_Gravacao OrElse
           Efetiva_Financeiro_Antes_Gravacao Then

            Await Controlador_Movimento.Efetiva_GravaAsync()

        End If

        If Controlador_Movimento_Tela_Saida.Controlador_Pre_Venda IsNot Nothing Then

            Controlador_Movimento_Tela_Saida.Controlador_Pre_Venda.Depois_Gravar()
        End If

        Balao_Aviso_Temporario = Nothing

        ' The waiting indicator is closed before the header state changes and focus moves.
        CallBack_Finalizar()

        'Quando da ERRO NÃO TIRAR O CARDE CABEÇALHO NEM DA FOCO ONde DEU ERRO
        If Controlador_Movimento.Linha.Ordem > 0 Then
            Mudar_Estado_Gravacao_Movimento_Cabecalho()
            Retorna_Objeto_Foco_Aba_Atual.Focus()
        End If

        ' A line that reports an error makes the result False, so Finalizou_Realiza_Gravacao skips
        ' the post-save chain.
        Return Not Controlador_Movimento.Linha.Tem_Erro
    End Function

#End Region

#End Region


End Class
