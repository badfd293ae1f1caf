' Handles the boleto actions of the outgoing movement screen, plus transfer-file export, the
' shortcut screen shown after stock is effected, and sales-order delivery. The e-mail button and
' the laser print button run the same guards: a saved movement, finance effected, corporate
' enabled, at least one boleto-type account, and the print-count check. The e-mail button then
' calls Abrir_Boletos directly. The laser path goes first through Boleto_Laser, which collects a
' complementary text, and then through Prepara_Boleto. Abrir_Boletos checks bank setup, runs
' Classe_Gera_Boletos in a thread, and reports progress, errors and completion through callbacks.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Ambiente
Imports TXTextControl
Imports S9_Sync_Classes
Imports JaltaRio_Boletos
Imports S9_Recursos
Imports Environment = System.Environment

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements S9_Classes.ITEF_Envio_Nota

#Region "Menu Botões Maiores "

#Region "Boletos"

    ''' <summary>
    ''' Generates the movement's boletos and opens the e-mail screen with them, provided every guard
    ''' passes; each failed guard shows its own message and stops before anything is generated.
    ''' </summary>
    Public Sub B_Boleto_Email_MouseUp() Handles B_Boleto_Email.MouseUp

        Dim x_Tela_Raiz As Grid = Tela_Raiz
        Dim x_Tela_Em_Si As Grid = Tela_Em_Si
        Dim x_Botao As Control = _
               _UC_Movimento_Prod_Serv. _
               UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        ' When the shortcut screen is currently a child of the root grid, dialogs and overlays go
        ' onto that screen's grids and its boleto button instead of the main screen's, so they
        ' appear where the user clicked.
        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            x_Tela_Raiz = Tela_Atalho.Tela_Raiz
            x_Tela_Em_Si = Tela_Atalho.Tela_Em_Si
            x_Botao = Tela_Atalho.B_Boleto
        End If

        ' A movement that is not yet saved has no financial order to look up accounts by.
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Efetivado_Financeiro = False Then
            Exibir_Dialogo("Atenção",
                           "Você deve primeiro efetivar o financeiro.", x_Botao)
            Exit Sub
        End If

        ' # Se não tem corporate
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        ' # Puxa contas
        Dim Controlador_Contas As New Classe_Financeiro_Contas_v2(Enumerador.Financeiro.Pagar_Receber.Receber,
                                                              Enumerador.Financeiro.Tela_De_Origem.Movimento)

        ' This query only collects the account ids; Abrir_Boletos later walks
        ' Controlador_Movimento's own account list and matches it against these ids by Ordem.
        Controlador_Contas.Pesquisar_Por_Ordem_Pai(Controlador_Movimento.Linha.Ordem_Financeiro)

        ' # Se não encontrou nada, exibe mensagem e sai
        If Controlador_Contas.Lista.Count = 0 Then
            Exibir_Dialogo("Atenção", "Não existe nenhuma conta nesta " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        Dim Tipo_De_Conta As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Boleto)

        ' Keeps only accounts whose type code equals the boleto code and reduces them to their
        ' Ordem ids, so other account types in the same movement are ignored.
        Dim Lista_Contas As List(Of Integer) = Controlador_Contas.Lista.Cast(Of IFinanceiro_Contas).Where(Function(x) x.Tipo = Tipo_De_Conta).Select(Function(x) x.Ordem).ToList()
        If Lista_Contas.Count = 0 Then
            Exibir_Dialogo("Atenção", "Não existe nenhum boleto nesta " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        Try
            ' A refusal from this check arrives as an exception; its message becomes the dialog
            ' and generation is skipped.
            Classe_Financeiro_Contas_Manutencao_v2.Verificar_Quantidade_Impressoes_Boleto_Carne_Permitidas()
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, x_Botao)
            Exit Sub
        End Try

        Dim Espera As New Espera_Circular

        Espera.Mensagem.Text = ""
        Espera.Mensagem_Auxilixar.Text = "Iniciando ..."
        Espera.Mensagem_Auxilixar.Visibility = Visibility.Visible

        ' The wait overlay is shown before generation starts, and the progress callback below
        ' keeps updating this same instance.
        Exibir_Tela(Espera, x_Tela_Raiz, x_Tela_Em_Si, True, 50)

        ' No complementary text is passed on the e-mail path, only an empty string.
        Abrir_Boletos(Lista_Contas,
                      Sub(Controlador_Boletos)
                          Enviar_Boletos_Email(Controlador_Boletos)
                      End Sub,
                      Sub(Mensagens As List(Of String))
                          Exibir_Dialogo("Atenção", String.Join(Environment.NewLine, Mensagens))
                      End Sub,
                      Sub(Recebidos As Integer, Adicionados_Fila As Integer, Maximo As Integer)
                          ' Receives (processed, added to queue, total) from Abrir_Boletos; only
                          ' processed and total drive the bar, e.g. 3 and 10 show value 3 of
                          ' maximum 10.
                          Espera.Progresso_Texto = "&P de &MAX (%%%%%%%%%%%)"
                          Espera.Progresso_Valor = Recebidos
                          Espera.Progresso_Maximo = Maximo
                      End Sub, "")

    End Sub

#End Region

#Region "Botões Imprimir"

    Public Sub Imprimir_Boleto_Laser_MouseUp() Handles Imprimir_Boleto_Laser.MouseUp
        Boleto_Laser()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Runs the same guard chain as the e-mail button, but instead of generating immediately it
    ''' opens the complementary-text screen and leaves generation to that screen's Imprimiu event.
    ''' </summary>
    Public Overrides Sub Boleto_Laser()

        Dim x_Tela_Raiz As Grid = Tela_Raiz
        Dim x_Tela_Em_Si As Grid = Tela_Em_Si
        Dim x_Botao As Control = _
               _UC_Movimento_Prod_Serv. _
               UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            x_Tela_Raiz = Tela_Atalho.Tela_Raiz
            x_Tela_Em_Si = Tela_Atalho.Tela_Em_Si
            x_Botao = Tela_Atalho.B_Boleto
        End If

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Efetivado_Financeiro = False Then
            Exibir_Dialogo("Atenção",
                           "Você deve primeiro efetivar o financeiro.", x_Botao)
            Exit Sub
        End If

        ' # Se não tem corporate
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Exibir_Dialogo("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        ' # Puxa contas
        Dim Controlador_Contas As New Classe_Financeiro_Contas_v2(Enumerador.Financeiro.Pagar_Receber.Receber,
                                                              Enumerador.Financeiro.Tela_De_Origem.Movimento)

        Controlador_Contas.Pesquisar_Por_Ordem_Pai(Controlador_Movimento.Linha.Ordem_Financeiro)

        ' # Se não encontrou nada, exibe mensagem e sai
        If Controlador_Contas.Lista.Count = 0 Then
            Exibir_Dialogo("Atenção", "Não existe nenhuma conta nesta " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        Dim Tipo_De_Conta As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tipos_Conta.Boleto)

        Dim Lista_Boletos As List(Of Integer) = Controlador_Contas.Lista.Cast(Of IFinanceiro_Contas).Where(Function(x) x.Tipo = Tipo_De_Conta).Select(Function(x) x.Ordem).ToList()
        If Lista_Boletos.Count = 0 Then
            Exibir_Dialogo("Atenção", "Não existe nenhum boleto nesta " &
                           Controlador_Movimento.Entrada_Saida_Minusculo &
                           ".", x_Botao)
            Exit Sub
        End If

        Try
            Classe_Financeiro_Contas_Manutencao_v2.Verificar_Quantidade_Impressoes_Boleto_Carne_Permitidas()
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, x_Botao)
            Exit Sub
        End Try

        ' Retorno_Foco tells the text screen which control gets focus back, matching the target
        ' chosen above.
        Dim UC_Tela As New UC_Movimento_Boleto_Texto_Complementar(Me)
        UC_Tela.Retorno_Foco = x_Botao

        ' # Evento para receber o texto complementar
        AddHandler UC_Tela.Imprimiu, Sub(Texto As Object)
                                         ' The event payload is an Object, so it is converted with
                                         ' CStr before being passed on with the boleto ids
                                         ' captured here.
                                         Prepara_Boleto(Lista_Boletos, CStr(Texto))
                                     End Sub

        Exibir_Tela(UC_Tela, x_Tela_Raiz, x_Tela_Em_Si)

    End Sub


    ''' <summary>
    ''' Entry point reached from the Imprimiu event. It works out the target grids again because it
    ''' runs later, when the shortcut screen may have been opened or closed.
    ''' </summary>
    Public Sub Prepara_Boleto(Lista_Contas As List(Of Integer), Texto As String)

        Dim x_Tela_Raiz As Grid = Tela_Raiz
        Dim x_Tela_Em_Si As Grid = Tela_Em_Si
        Dim x_Botao As Control = _
               _UC_Movimento_Prod_Serv. _
               UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            x_Tela_Raiz = Tela_Atalho.Tela_Raiz
            x_Tela_Em_Si = Tela_Atalho.Tela_Em_Si
            x_Botao = Tela_Atalho.B_Boleto
        End If

        Dim Espera As New Espera_Circular

        Espera.Mensagem.Text = ""
        Espera.Mensagem_Auxilixar.Text = "Iniciando ..."
        Espera.Mensagem_Auxilixar.Visibility = Visibility.Visible

        Exibir_Tela(Espera, x_Tela_Raiz, x_Tela_Em_Si, True, 50)

        ' Uses the same success, error and progress callbacks as the e-mail button; only the
        ' complementary text differs.
        Abrir_Boletos(Lista_Contas,
                      Sub(Controlador_Boletos)
                          Enviar_Boletos_Email(Controlador_Boletos)
                      End Sub,
                      Sub(Mensagens As List(Of String))
                          Exibir_Dialogo("Atenção", String.Join(Environment.NewLine, Mensagens))
                      End Sub,
                      Sub(Recebidos As Integer, Adicionados_Fila As Integer, Maximo As Integer)
                          Espera.Progresso_Texto = "&P de &MAX (%%%%%%%%%%%)"
                          Espera.Progresso_Valor = Recebidos
                          Espera.Progresso_Maximo = Maximo
                      End Sub, Texto)

    End Sub

    ''' <summary>
    ''' Checks every selected account before anything is generated, then hands the whole
    ''' financial-accounts controller and the text to Classe_Gera_Boletos. The first account that
    ''' fails a check ends the method, so no boleto is produced for any account.
    ''' </summary>
    Private Async Sub Abrir_Boletos(Lista_Contas As List(Of Integer), Callback_Sucesso As Action(Of Classe_Gera_Boletos), Callback_Erro As Action(Of List(Of String)), Callback_Progresso As Action(Of Integer, Integer, Integer), Texto As String)

        ' # Boletos para cada conta
        For Each Conta In Controlador_Movimento.Controlador_Financeiro.Controlador_Financeiro_Contas.Lista

            ' Accounts of the movement that are not in the requested id list are neither checked
            ' nor allowed to block the run.
            If Not Lista_Contas.Contains(Conta.Ordem) Then Continue For

            ' # Verifica CNAB
            Select Case Conta.Instrucao_Bancaria
                ' An account with any of these three CNAB instructions stops the whole run with a
                ' consistency message.
                Case S9_Ambiente.Enumerador.Financeiro.Instrucao_Bancaria.Registro_CNAB240,
                     S9_Ambiente.Enumerador.Financeiro.Instrucao_Bancaria.Registro_CNAB400,
                     S9_Ambiente.Enumerador.Financeiro.Instrucao_Bancaria.Pagamento_Eletronico_CNAB240
                    Exibir_Dialogo("Atenção", "Boleto não emitido, verifique as consistências na conta.", Retorna_Objeto_Foco_Aba_Atual())
                    Exit Sub
            End Select

            ' # Verifica o Banco
            If Conta.Banco Is Nothing OrElse (Conta.Banco.Layout Is Nothing OrElse Conta.Banco.Layout.Layout Is Nothing) Then
                ' A boleto cannot be laid out without a bank that has a Layout and an inner
                ' Layout.Layout, so a missing link at any level aborts.
                Exibir_Dialogo("Atenção", "Boleto não emitido, verifique o cadastro do banco.", Retorna_Objeto_Foco_Aba_Atual())
                Exit Sub
            End If

        Next

        ' # Instancia o Gerador de Boleto
        Dim Controlador_Boletos = New Classe_Gera_Boletos(Controlador_Movimento.Controlador_Financeiro.Controlador_Financeiro_Contas, Texto)

        ' # Processa em Thread
        Controlador_Boletos.Processar_Thread_v2(Sub(Progresso As Integer, Total As Integer, Adicionados_Processamento As Integer, Adicionados_Na_Fila As Integer)

                                                     ' # Progresso de Carga
                                                     Callback_Progresso(Progresso, Adicionados_Processamento, Total)

                                                     ' # Armazena processados
                                                     Dim Processados = Controlador_Boletos.Boletos.Lista_Boletos
                                                     ' This runs on each progress report. Exit Sub here
                                                     ' returns only from this lambda, so nothing is
                                                     ' written to the remittance while no boletos have
                                                     ' been produced yet.
                                                     If Processados Is Nothing OrElse Processados.Count = 0 Then Exit Sub

                                                     ' # Verifica se tem CNAB na fila
                                                     If Controlador_Boletos.Processados.Any(Function(x) x.Registro_Cnab Is Nothing) Then Exit Sub

                                                     ' # Obtem todos os Ids dos registros de CNAB 
                                                     Dim Ids_CNAB = Controlador_Boletos.Processados.Select(Function(x) x.Registro_Cnab.OID).ToList
                                                     ' The remittance is written only when every
                                                     ' processed boleto carries a CNAB record; a single
                                                     ' one without a record skips the write for this
                                                     ' report.
                                                     If Ids_CNAB Is Nothing OrElse Ids_CNAB.Count = 0 Then Exit Sub

                                                     ' Passes the OIDs of all processed CNAB records
                                                     ' collected so far to Gravar_Remessa on the
                                                     ' movement's account controller.
                                                     Controlador_Movimento.Controlador_Financeiro.Controlador_Financeiro_Contas.Gravar_Remessa(Ids_CNAB)

                                                 End Sub, Function()

                                                              ' The completion function hands the finished
                                                              ' generator to the caller's success callback; its
                                                              ' return value is Nothing.
                                                              Callback_Sucesso(Controlador_Boletos)

                                                              Return Nothing
                                                          End Function, Sub(Mensagens As List(Of String))

                                                                            ' Error messages from the generator go straight to
                                                                            ' the caller, which joins them one per line in a
                                                                            ' dialog.
                                                                            Callback_Erro(Mensagens)

                                                                        End Sub)

    End Sub

    ''' <summary>
    ''' Builds the e-mail recipient from the movement's current client and opens the send-mail
    ''' screen with the generated boletos attached.
    ''' </summary>
    Private Sub Enviar_Boletos_Email(Controlador As Classe_Gera_Boletos)

        Dim x_Tela_Raiz As Grid = Tela_Raiz
        Dim x_Tela_Em_Si As Grid = Tela_Em_Si
        Dim x_Botao As Control = _
               _UC_Movimento_Prod_Serv. _
               UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ

        If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
            x_Tela_Raiz = Tela_Atalho.Tela_Raiz
            x_Tela_Em_Si = Tela_Atalho.Tela_Em_Si
            x_Botao = Tela_Atalho.B_Boleto
        End If

        ' # Realiza Envio

        Dim Cliente_Email As New Cli_For
        ' A new Cli_For is filled with only Ordem, Codigo and Nome from the movement's client
        ' line; no other field is copied.
        With Cliente_Email
            .Ordem = Controlador_Movimento.Controlador_Cli_For.Linha.Ordem
            .Codigo = Controlador_Movimento.Controlador_Cli_For.Linha.Codigo
            .Nome = Controlador_Movimento.Controlador_Cli_For.Linha.Nome
        End With

        ' Classe_Envio_Email_Boleto pairs that recipient with the generator's Lista_Boletos, which
        ' UC_Enviar_Email then works with.
        Dim Pessoa_Email_Boleto = New Classe_Envio_Email_Boleto(Cliente_Email, Controlador.Boletos.Lista_Boletos)

        ' The resolved grids and button are passed both to the constructor and to Exibir_Tela, so
        ' the send screen opens over the screen the user came from.
        Dim UC_Tela_Enviar_Email As New UC_Enviar_Email(Of Classe_Envio_Email_Boleto)(x_Tela_Raiz, x_Tela_Em_Si, Pessoa_Email_Boleto, "", Ambiente.Estilo_Borda_Fundo_Modulos.Servico, x_Botao)
        Exibir_Tela(UC_Tela_Enviar_Email, x_Tela_Raiz, x_Tela_Em_Si)

    End Sub

    ''' <summary>
    ''' Asks for a destination path and writes the movement's transfer file there, then logs the
    ''' path.
    ''' </summary>
    Private Sub Gerar_Arquivo_TransferenciaMouseUp(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Gerar_Arquivo_Transferencia.MouseUp

        ' Offline mode is checked before the new-row check, so it takes precedence when both
        ' apply.
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Exibir_Dialogo("Atenção", "Não será possível gerar arquivo de transferência quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " &
        Controlador_Movimento.Entrada_Saida_Minusculo & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        ' # Pega nome do arquivo
        Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog()

        ' # Define nome sugerido
        saveFileDialog.InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath
        ' Suggests the startup folder plus "Transf", the movement's Sequencia and ".ts9"; a
        ' Sequencia of 125 gives StartUpPath\Transf125.ts9.
        saveFileDialog.FileName = S9_Ambiente.Ambiente.Sistema.StartUpPath & "\Transf" & Me.Controlador_Movimento.Linha.Sequencia & ".ts9"
        saveFileDialog.Filter = "Arquivo Transferência Shop9 (*.ts9) | *.ts9"

        ' # Obtém nome do arquivo 
        If saveFileDialog.ShowDialog() Then
            ' ShowDialog returns a nullable Boolean; a cancelled or unset result fails the If and
            ' exits, and an accepted but empty name exits as well.
            If saveFileDialog.FileName = String.Empty Then Exit Sub
        Else
            Exit Sub
        End If

        Dim File_Name = saveFileDialog.FileName

        ' The log entry is written only after Gerar_Arquivo_Transferencia returns, so an exception
        ' from it leaves no log.
        Me.Controlador_Movimento.Gerar_Arquivo_Transferencia(File_Name)
        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir_Transferencia, "Gerou Arquivo de Transferência em: " & File_Name)

    End Sub

    ''' <summary>
    ''' Opens the shortcut screen after stock effecting, but only when the movement configuration
    ''' sets the display moment to after stock effecting.
    ''' </summary>
    Protected Overrides Sub Validar_Configuracoes_Apos_Efetivar_Estoque()

        ' Validar Exibir Tela Apos Efetivar Estoque
        If Not Controlador_Movimento.Configuracoes_Movimento.MOMENTO_EXIBIR_TELA_ATALHO _
                = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.Configuracao.Saida.Momento_Exibir_Tela_Atalho.Apos_Efetivar_Estoque) Then
            Return
        End If

        ' GetValueOrDefault treats an unset Efetivado_Estoque as False, so the shortcut screen
        ' stays closed.
        If Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault Then
            Exibir_Tela_Atalho()
        End If

    End Sub

    ''' <summary>
    ''' Opens the delivery screen for a sales order that is saved, confirmed and not cancelled, then
    ''' logs it and subscribes to the screen's cancel and complete events.
    ''' </summary>
    Private Sub Pedido_Venda_Entrega_Click(sender As Object, e As RoutedEventArgs) Handles Pedido_Venda_Entrega.MouseUp
        If Controlador_Movimento.Linha_Nova Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma saída antes de continuar.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        ' The operation type code must equal the sales-order code; any other saída type is
        ' refused.
        If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Pedido_De_Venda) Then
            Exibir_Dialogo("Atenção", "A operação deve ser do tipo 'Pedido de Venda'.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If
        If Not Controlador_Movimento.Linha.Efetivado_Estoque.GetValueOrDefault Then
            Exibir_Dialogo("Atenção", "Este Pedido de Venda ainda não foi confirmado.", B_Gravar)
            Exit Sub
        End If
        ' A sales order that was effected and later had its stock reverted counts as cancelled and
        ' cannot deliver items.
        If Controlador_Movimento.Linha.Desefetivado_Estoque = True Then
            Exibir_Dialogo("Atenção", "Este pedido de venda foi cancelado e não será possível entregar os itens.", B_Gravar)
            Exit Sub
        End If
        Dim UC_Tela As New UC_Movimento_Pedido_Venda_Entrega(Me)
        Exibir_Tela(UC_Tela, Tela_Raiz, Tela_Em_Si)

        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Gerar_Pedido_De_Venda, "Abriu Tela de Pedido de Vendas Entregar Itens")
        ' Both handlers are attached after the screen is shown and the log is written; the cancel
        ' and complete events are handled by NotifyDeliveryCancelled and OnDeliveryCompleted.
        AddHandler UC_Tela.Cancelou_Entrega, AddressOf NotifyDeliveryCancelled
        AddHandler UC_Tela.Concluiu_Entrega, AddressOf OnDeliveryCompleted
    End Sub

End Class
