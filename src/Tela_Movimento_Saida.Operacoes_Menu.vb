' Nested helper classes let the output movement screen finish its menu actions once a dialog, a
' search, an animation or a background job calls back. The actions are swapping the operation,
' importing items from a selected movement, from another output, from a branch transfer or from a
' service order, and generating boletos. Each helper keeps a reference back to the screen and the
' data its callback needs, and the caller must fill those fields before passing one of its methods
' on as a delegate. Import helpers keep their result in fields: an error dictionary and a
' validation message. A Show method then picks a warning dialog, the not-imported list, or just
' moving focus back. Boleto handlers post each progress, error and completion update to the
' screen's Dispatcher, so spinner text and dialogs are touched on the dispatcher thread.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports Log_Enum = S9_Classe_Dados.Util.Log.[Enum]

Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements ITEF_Envio_Nota

#Region "Operações de Menu"

    Partial Friend Class CopiaSaidaHolder

        ''' <summary>
        ''' Screen whose controller, root containers and tabs every method here uses; it must be set
        ''' before ShowSwapOperation runs.
        ''' </summary>
        Public Owner As Tela_Movimento_Saida

        ''' <summary>
        ''' OnSwapCompleted is attached to Concluiu_Troca before the control is displayed, so
        ''' finishing the swap always routes back here with the chosen operation.
        ''' </summary>
        Public Sub ShowSwapOperation()

            Dim Controle As New UC_Movimento_Troca_Operacao_Saida(Owner, True)
            AddHandler Controle.Concluiu_Troca, AddressOf OnSwapCompleted
            Modulo_Animacoes.Exibir_Tela(Controle, Owner.Tela_Raiz, Owner.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Sub

        ''' <summary>
        ''' Async Sub: the awaited Mudar_Operacao resumes on the calling context, and any exception
        ''' it raises is caught below and shown as a dialog, because an Async Sub gives the caller
        ''' nothing to observe.
        ''' </summary>
        Public Async Sub OnSwapCompleted(Operacao As Operacoes)

            ' Created before the Try so that the awaited copy result can be stored on it and
            ' displayed from it.
            Dim Retorno As New ImportedItemsNotice()
            Retorno.Parent = Me

            Try
                Retorno.CopyResult = Await Owner.Controlador_Movimento.Mudar_Operacao(Operacao)

                ' A Nothing list and an empty list both skip the notice, leaving the screen as it
                ' was after the swap.
                If Retorno.CopyResult.Lista_Itens_Nao_Adicionados IsNot Nothing AndAlso Retorno.CopyResult.Lista_Itens_Nao_Adicionados.Count > 0 Then
                    ' The not-imported notice is shown as soon as the swap finishes.
                    Retorno.ShowImportedItemsNotice()
                End If

            Catch ex As Exception
                ' Only the exception's Message reaches the user, under the title "Atenção"; the
                ' stack and any inner exceptions are not shown.
                Dim Erro As New ErrorDialogNotice()
                Erro.[Error] = ex
                Erro.Parent = Me
                Erro.ShowErrorDialog()
            End Try

        End Sub

        ''' <summary>
        ''' Carries the result of the swap copy together with a link back to the holder, because the
        ''' screen is only reached through Parent.Owner.
        ''' </summary>
        Friend Class ImportedItemsNotice

            Public CopyResult As Classe_Movimento_Saida_Tela_Saida.Retorno_Copia_Saida
            Public Parent As CopiaSaidaHolder

            ''' <summary>
            ''' The focus object of the current tab is read while the list is opened. The product
            ''' tab is then enlarged and its search box focused, so the user can add the rejected
            ''' items again.
            ''' </summary>
            Public Sub ShowImportedItemsNotice()

                UC_Movimento_Erro_Item_Nao_Importado.Exibir(CopyResult.Lista_Itens_Nao_Adicionados, Parent.Owner.Tela_Raiz, Parent.Owner.Tela_Em_Si, "Itens não importados", Parent.Owner.Retorna_Objeto_Foco_Aba_Atual())

                Parent.Owner.Aumentar_Aba(MovementScreenBase.Abas_Movimento.Prod_Serv, True)
                Parent.Owner._UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()

            End Sub

        End Class

        ''' <summary>
        ''' Carries the exception from a failed swap to a plain warning dialog on the owner screen.
        ''' </summary>
        Friend Class ErrorDialogNotice

            Public [Error] As Exception
            Public Parent As CopiaSaidaHolder

            Public Sub ShowErrorDialog()
                Parent.Owner.Exibir_Dialogo("Atenção", [Error].Message, Parent.Owner.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            End Sub

        End Class

    End Class

#End Region

#Region "Selecionar Orcamento"

    ''' <summary>
    ''' Links a search over entry movements to the output screen. SearchBox and OutputScreen must be
    ''' set before its methods are used as search callbacks.
    ''' </summary>
    Friend Class EntradaBuscaContext

        Public SearchBox As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)
        Public OutputScreen As Tela_Movimento_Saida

        ''' <summary>
        ''' Picks the list layout from the template name. "Busca_Completa_Movimento" gets the wrap
        ''' panel resource, and any other name gets the stack panel.
        ''' </summary>
        Public Sub ApplySearchPanel(send As Object, Nome_Template As String)

            If Nome_Template = "Busca_Completa_Movimento" Then
                SearchBox.Buscar.Reseta_7_Segundos()
                Dim Item As ItemsPanelTemplate = SearchBox.FindResource("ItemsPanel_WrapPanel")

                If Item IsNot Nothing Then
                    SearchBox.ListBox_Busca.ItemsPanel = Item
                End If

                ' When nothing is bound to the list yet, the controller's editable list is started
                ' before the default view is refreshed below.
                If SearchBox.ListBox_Busca.ItemsSource Is Nothing Then SearchBox.Controlador.Inicia_Lista_Editavel(Nothing)

                SearchBox.Usar_Wrap_Panel = True

                ' Refresh makes the default view rebuild its items, so they are laid out again in
                ' the panel that was just assigned.
                CollectionViewSource.GetDefaultView(SearchBox.ListBox_Busca.ItemsSource).Refresh()

            Else

                Dim Item As ItemsPanelTemplate = SearchBox.FindResource("ItemsPanel_Stack")

                If Item IsNot Nothing Then
                    SearchBox.ListBox_Busca.ItemsPanel = Item
                End If

            End If

        End Sub

        ''' <summary>
        ''' Buscando_Movimento is cleared first on every path, including cancel and a Nothing
        ''' selection, so the screen stops waiting on the search whatever happens.
        ''' </summary>
        Public Sub ImportSelectedMovement(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)

            OutputScreen.Buscando_Movimento = False

            If Cancelado = False Then

                ' The items are not taken from the selected entity. It only serves as a check that
                ' something was chosen, and the items come from the search controller below.
                If Entidade_Selecionada Is Nothing Then Exit Sub

                Dim Lista_Itens As New List(Of Movimento_Item)

                ' Each item of the search controller becomes a new Movimento_Item_Saida owned by
                ' the output screen's item controller. Transfere_Dados copies the data into it. An
                ' empty Lista_Tipo still imports an empty list.
                For Each Item As Movimento_Item In SearchBox.Controlador.Controlador_Itens.Lista_Tipo
                    Dim Item_Saida As New Movimento_Item_Saida(OutputScreen.Controlador_Movimento.Controlador_Itens)
                    Objetos.Transfere_Dados(Item, Item_Saida, Nothing, Nothing, False)
                    Lista_Itens.Add(Item_Saida)
                Next

                ' The client line of the searched movement is passed along with the converted
                ' items.
                OutputScreen.Importar_Itens_Saida(Lista_Itens, SearchBox.Controlador.Controlador_Cli_For.Linha)

            End If

        End Sub

    End Class

#End Region

#Region "Importar Itens de Outra Saida"

    ''' <summary>
    ''' Caller sets Items, ClientView and Screen, runs ImportItemsFromOutput, then reads
    ''' ImportErrors to find which items were rejected.
    ''' </summary>
    Friend Class OutputItemsImporter

        Public ClientView As View_Cli_For_Movimento
        Public ImportErrors As Dictionary(Of Movimento_Item, Exception)
        Public Items As IEnumerable(Of Movimento_Item)
        Public Screen As Tela_Movimento_Saida

        ''' <summary>
        ''' Commission is recalculated after the import so that it covers the newly added items. The
        ''' log entry is written last, once both steps have returned without throwing.
        ''' </summary>
        Public Sub ImportItemsFromOutput()
            ImportErrors = Screen.Controlador_Movimento.Importar_Itens(Items, ClientView)
            Screen.Controlador_Movimento.Controlador_Itens.Recalcular_Comissao_Itens()
            Screen.Grava_Log_V2(Log_Enum.Acao_INTERMEDIARIO.Outras_Funcionalidades, "Importou itens de outra saída", True, True)
        End Sub

    End Class

#End Region

#Region "Transferência entre Filiais"

    ''' <summary>
    ''' Holds the screen for a confirmation dialog whose answer decides whether the branch-transfer
    ''' search is opened.
    ''' </summary>
    Friend Class ImportaOrdensHolder

        Public Screen As Tela_Movimento_Saida

        ''' <summary>
        ''' "Não" cancels, and every other button continues. An operation set to move stock also
        ''' stops here with a warning, because transfer items cannot be imported into it.
        ''' </summary>
        Public Sub OpenTransferSearch(d As Dialogo, a As Dialogo_Concluido_EventArgs)

            Dim Busca As New OrdensImportadasHolder()
            Busca.Owner = Me

            If d.Botao_Selecionado = "Não" Then Exit Sub

            If Screen.Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Estoque Then
                Screen.Exibir_Dialogo("Atenção", "A operação selecionada esta configurada para diminuir o estoque, não será possível importar os produtos de uma transferência.", Screen.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                Exit Sub
            End If

            ' The simple filter grid is disabled. The full filter is cleared and then limited to
            ' concluded transfers, with in-progress ones excluded, so these settings override any
            ' earlier filter state.
            Busca.Search = New Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)("Transferência entre Filiais - Busca", {"Busca_Simples_Transferencia_Filiais", "Busca_Completa_Transferencia_Filiais"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Completo(), Nothing, Nothing, False, False, New Tela_Transferencia_Entre_Filiais_Busca_Filtro_Simples(), "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Saida_Tela_Transferencia(False), Nothing, Nothing, "Movimento_Transferencia", Nothing)
            Busca.Search.Grid_Filtro_Simples.IsEnabled = False

            Busca.Search.Controlador.Controlador_Filtro.Limpa_Propriedades()

            Busca.Search.Controlador.Controlador_Filtro.Situacao_Concluida = True
            Busca.Search.Controlador.Controlador_Filtro.Situacao_Em_Andamento = False

            ' The result handler is attached before Abrir_Selecao, so the selection is never
            ' missed.
            AddHandler Busca.Search.Terminou_Pesquisa, AddressOf Busca.OnTransferSearchFinished

            ' The product search box is passed twice to Abrir_Selecao, alongside the screen's root
            ' containers.
            Busca.Search.Abrir_Selecao(Screen.Tela_Raiz, Screen.Tela_Em_Si, Screen.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, "", New Thickness(45, 40, 45, 40), Screen.UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, False, True, True, False, True)

        End Sub

        ''' <summary>
        ''' Joins the transfer search window to its owner holder, so the worker can reach both the
        ''' search controller and the output screen.
        ''' </summary>
        Friend Class OrdensImportadasHolder

            Public Search As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)
            Public Owner As ImportaOrdensHolder

            ''' <summary>
            ''' A cancelled search or a Nothing selection ends without importing anything or showing
            ''' any dialog.
            ''' </summary>
            Public Sub OnTransferSearchFinished(Cancelado As Boolean, Entidade_Selecionada As Movimento_Transferencia_Detalhes)

                Dim Detalhes As New TransferItemsImporter()
                Detalhes.Detail = Entidade_Selecionada

                If Cancelado = False AndAlso Entidade_Selecionada IsNot Nothing Then
                    Dim Importacao As New TransferItemsImporter.TransferImportWorker()
                    Importacao.TransferDetailHolder = Detalhes
                    Importacao.TransferHandler = Me
                    Importacao.ValidationMessage = ""

                    ' ImportTransferItems runs on the UI thread: it adds the items to the list the
                    ' screen is bound to. ShowTransferResult then opens dialogs and moves focus.
                    Importacao.ImportTransferItems()

                    Importacao.ShowTransferResult()
                End If

            End Sub

            ''' <summary>
            ''' Holds the transfer record the user picked; its Ordem_Movimento identifies the items
            ''' to load.
            ''' </summary>
            Friend Class TransferItemsImporter

                Public Detail As Movimento_Transferencia_Detalhes

                ''' <summary>
                ''' Import and display are split into two steps. ImportTransferItems stores its
                ''' outcome in ItemErrors or ValidationMessage, and ShowTransferResult reads it.
                ''' </summary>
                Friend Class TransferImportWorker

                    Public ItemErrors As Dictionary(Of Movimento_Item, Exception)
                    Public ValidationMessage As String
                    Public TransferDetailHolder As TransferItemsImporter
                    Public TransferHandler As OrdensImportadasHolder

                    Public Sub ImportTransferItems()
                        ' The search controller must be loaded with the transfer's items first.
                        ' The import call below reads its items from that same controller.
                        ' A failure becomes the message ShowTransferResult shows.
                        Try
                            TransferHandler.Search.Controlador.Controlador_Itens.Pesquisar(TransferDetailHolder.Detail.Ordem_Movimento)
                            ' After an exception ItemErrors stays Nothing, so the result step
                            ' relies only on ValidationMessage.
                            ItemErrors = TransferHandler.Owner.Screen.Controlador_Movimento.Importar_Itens_Sem_Configuracao(TransferHandler.Search.Controlador, False, False)
                        Catch ex As Exception
                            ValidationMessage = Funcoes.Monta_String_Excecoes(ex)
                        End Try
                    End Sub

                    ''' <summary>
                    ''' The validation message takes precedence over the per-item errors. With
                    ''' neither, focus just returns to the current tab.
                    ''' </summary>
                    Public Sub ShowTransferResult()
                        If Not String.IsNullOrEmpty(ValidationMessage) Then
                            TransferHandler.Owner.Screen.Exibir_Dialogo("Atenção", ValidationMessage, TransferHandler.Owner.Screen.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                        ElseIf ItemErrors IsNot Nothing AndAlso ItemErrors.Count > 0 Then
                            UC_Movimento_Erro_Item_Nao_Importado.Exibir(ItemErrors, TransferHandler.Owner.Screen.Tela_Raiz, TransferHandler.Owner.Screen.Tela_Em_Si, "Itens não importados", TransferHandler.Owner.Screen.Retorna_Objeto_Foco_Aba_Atual())
                        Else
                            TransferHandler.Owner.Screen.Retorna_Objeto_Foco_Aba_Atual().Focus()
                        End If
                    End Sub

                End Class

            End Class

        End Class

    End Class

#End Region

#Region "Copiar OS"

    ''' <summary>
    ''' OrdemServico must be set before the copy event fires, because the import reads its items
    ''' from OrdemServico.Controlador_OS and not from the event arguments.
    ''' </summary>
    Friend Class ImportarOrdemServicoContext

        Public OrdemServico As ServiceOrderImportScreen
        Public Screen As Tela_Movimento_Saida

        Public Async Sub OnOrdemServicoCopied(Args As Copiar_Detalhes_OS_EventArgs)

            ' The event arguments are wrapped so that the importer can read the selected service
            ' order's Ordem and Numero.
            Dim Argumentos As New OrdemServicoArgsHolder()
            Argumentos.Args = Args

            Dim Importacao As New OrdemServicoArgsHolder.OrdemServicoImporter()
            Importacao.Holder = Argumentos
            Importacao.Owner = Me
            Importacao.ValidationMessage = ""

            ' The duplicate check runs on a worker thread. After the Await, the WPF context brings
            ' execution back to the UI thread, where the import adds the items to the list the screen
            ' is bound to and ShowOrdemServicoResult shows its dialogs. A failure of either becomes
            ' the message ShowOrdemServicoResult shows.
            Try
                If Not Await Task.Run(New Func(Of Boolean)(AddressOf Importacao.HasImportedOrdemServico)) Then
                    Importacao.ImportOrdemServico()
                Else
                    Importacao.ValidationMessage = "Os itens dessa ordem de serviço já foram importados."
                End If
            Catch ex As Exception
                Importacao.ValidationMessage = Funcoes.Monta_String_Excecoes(ex)
            End Try

            Importacao.ShowOrdemServicoResult()

        End Sub

        Friend Class OrdemServicoArgsHolder

            Public Args As Copiar_Detalhes_OS_EventArgs

            Friend Class OrdemServicoImporter

                Public ImportErrors As Dictionary(Of Movimento_Item, Exception)
                Public ValidationMessage As String
                Public Holder As OrdemServicoArgsHolder
                Public Owner As ImportarOrdemServicoContext

                ''' <summary>
                ''' Runs on a worker thread. The pending check decides first, and only then is the
                ''' database queried for a recorded import with the same service order Ordem.
                ''' </summary>
                Public Function HasImportedOrdemServico() As Boolean
                    ' One imported into the sale being typed, which is not written yet, counts too.
                    If Owner.Screen.Controlador_Movimento.OS_Importada_Pendente(Holder.Args.OS_Selecionada.Ordem) Then Return True
                    ' Each call opens its own context, and Using disposes it once Any has
                    ' returned.
                    Using Contexto As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                        Return Contexto.Set(Of Movimento_Ordem_Servico_Importada)().Any(Function(I) I.Ordem_Movimento_Ordem_Servico = Holder.Args.OS_Selecionada.Ordem)
                    End Using
                End Function

                ''' <summary>
                ''' The log line is written only after Importar_Itens_Ordem_Servico returns without
                ''' throwing. It includes the service order Numero, and a failure goes to the
                ''' caller's Catch.
                ''' </summary>
                Public Sub ImportOrdemServico()
                    ImportErrors = Owner.Screen.Controlador_Movimento.Importar_Itens_Ordem_Servico(Owner.OrdemServico.Controlador_OS)
                    Owner.Screen.Grava_Log_V2(Log_Enum.Acao_INTERMEDIARIO.Outras_Funcionalidades, "Importou Ordem de Serviço Número: " & Holder.Args.OS_Selecionada.Numero, False, True)
                End Sub

                ''' <summary>
                ''' Same precedence as the transfer flow. The message comes first, then the list of
                ''' rejected items, and otherwise focus returns to the current tab.
                ''' </summary>
                Public Sub ShowOrdemServicoResult()
                    If Not String.IsNullOrEmpty(ValidationMessage) Then
                        Owner.Screen.Exibir_Dialogo("Atenção", ValidationMessage, Owner.Screen.Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    ElseIf ImportErrors IsNot Nothing AndAlso ImportErrors.Count > 0 Then
                        UC_Movimento_Erro_Item_Nao_Importado.Exibir(ImportErrors, Owner.Screen.Tela_Raiz, Owner.Screen.Tela_Em_Si, "Itens não importados", Owner.Screen.Retorna_Objeto_Foco_Aba_Atual())
                    Else
                        Owner.Screen.Retorna_Objeto_Foco_Aba_Atual().Focus()
                    End If
                End Sub

            End Class

        End Class

    End Class

#End Region

#Region "Boletos"

    ''' <summary>
    ''' State shared by the callbacks of email boleto generation. The spinner shows progress,
    ''' FocusControl gets focus back, and AccountType filters accounts.
    ''' </summary>
    Friend Class BoletoEmailContext

        Public FocusControl As Control
        Public Spinner As Espera_Circular
        Public AccountType As String
        Public Screen As Tela_Movimento_Saida

        ''' <summary>
        ''' Predicate for filtering accounts: true when Tipo_Conta equals AccountType.
        ''' </summary>
        Public Function MatchesAccountType(i As IFinanceiro_Contas) As Boolean
            Return i.Tipo_Conta = AccountType
        End Function

        ''' <summary>
        ''' These handlers only build a small carrier object and queue its method with BeginInvoke.
        ''' They return at once, without waiting for the UI work to run.
        ''' </summary>
        Public Sub OnBoletoErrors(Erros As List(Of String))
            Dim Notificacao As New BoletoErrorsNotifier()
            Notificacao.Owner = Me
            Notificacao.Errors = Erros
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Notificacao.HideErrorSpinner))
        End Sub

        Public Sub OnBoletoGenerated(Boletos As Classe_Gera_Boletos)
            Dim Envio As New BoletoSendNotifier()
            Envio.Boletos = Boletos
            Envio.Owner = Me
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Envio.HideSpinnerForSend))
        End Sub

        ''' <summary>
        ''' Values are copied into a new updater on each call, so every queued update shows its own
        ''' numbers even when several are waiting.
        ''' </summary>
        Public Sub OnBoletoProgress(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer)
            Dim Progresso As New BoletoProgressUpdater()
            Progresso.Percent = Porcentagem_Concluida
            Progresso.Position = Posicao_Atual
            Progresso.Total = Total
            Progresso.Owner = Me
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Progresso.UpdateProgressText))
        End Sub

        Friend Class BoletoErrorsNotifier

            Public Errors As List(Of String)
            Public Owner As BoletoEmailContext

            ''' <summary>
            ''' The spinner hide gets ShowBoletoErrors as its callback, so the errors are reported
            ''' through the hide animation.
            ''' </summary>
            Public Sub HideErrorSpinner()
                Modulo_Animacoes.Ocultar_Tela(Owner.Spinner, 50, 0, True, New Animacoes.Opacidade_CallBack(AddressOf ShowBoletoErrors), False, Nothing)
            End Sub

            ''' <summary>
            ''' Errors are joined one per line under a heading. An empty list shows no dialog and
            ''' only moves focus back.
            ''' </summary>
            Public Sub ShowBoletoErrors()
                If Errors.Count > 0 Then
                    Owner.Screen.Exibir_Dialogo("Atenção", "Ocorreram os seguintes erros:" & vbCrLf & vbCrLf & String.Join(vbCrLf, Errors), Owner.FocusControl, False, Nothing)
                Else
                    Owner.FocusControl.Focus()
                End If
            End Sub

        End Class

        Friend Class BoletoSendNotifier

            Public Boletos As Classe_Gera_Boletos
            Public Owner As BoletoEmailContext

            ''' <summary>
            ''' Emailing is passed as the hide callback, so Enviar_Boletos_Email is called from the
            ''' spinner's hide animation.
            ''' </summary>
            Public Sub HideSpinnerForSend()
                Modulo_Animacoes.Ocultar_Tela(Owner.Spinner, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf SendBoletosEmail), False, Nothing)
            End Sub

            Public Sub SendBoletosEmail()
                Owner.Screen.Enviar_Boletos_Email(Boletos)
            End Sub

        End Class

        Friend Class BoletoProgressUpdater

            Public Percent As Integer
            Public Position As Integer
            Public Total As Integer
            Public Owner As BoletoEmailContext

            Public Sub UpdateProgressText()
                ' For example, 40, 2 and 5 display "40%" and "Gerando 2 de 5 boletos.".
                Owner.Spinner.Mensagem.Text = Percent & "%"
                Owner.Spinner.Mensagem_Auxilixar.Text = "Gerando " & Position & " de " & Total & " boletos."
            End Sub

        End Class

    End Class

    ''' <summary>
    ''' State for boleto preparation that asks for complementary text first. Ids are the records to
    ''' prepare, and ComplementControl is the text entry to close.
    ''' </summary>
    Friend Class BoletoLaserContext

        Public Ids As List(Of Integer)
        Public ComplementControl As UC_Movimento_Boleto_Texto_Complementar
        Public AccountType As String
        Public Screen As Tela_Movimento_Saida

        Public Function MatchesComplementaryAccountType(i As IFinanceiro_Contas) As Boolean
            Return i.Tipo_Conta = AccountType
        End Function

        ''' <summary>
        ''' Entry point that takes an Object; CStr converts it before the text is applied.
        ''' </summary>
        Public Sub OnComplementaryText(Texto As Object)
            ApplyComplementaryText(CStr(Texto))
        End Sub

        ''' <summary>
        ''' The text control is hidden, and PrepareBoleto is passed as the hide callback together
        ''' with the entered text and the stored Ids.
        ''' </summary>
        Public Sub ApplyComplementaryText(Texto_Complementar As String)
            Dim Gravacao As New ComplementaryTextSaver()
            Gravacao.Text = Texto_Complementar
            Gravacao.Owner = Me
            Modulo_Animacoes.Ocultar_Tela(ComplementControl, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf Gravacao.PrepareBoleto), False, Nothing)
        End Sub

        Friend Class ComplementaryTextSaver

            Public Text As String
            Public Owner As BoletoLaserContext

            Public Sub PrepareBoleto()
                Owner.Screen.Prepara_Boleto(Owner.Ids, Text)
            End Sub

        End Class

    End Class

    Partial Friend Class BoletoBatchHandlers

        Public Percent As Integer
        Public FocusControl As Control
        Public Spinner As Espera_Circular
        Public Screen As Tela_Movimento_Saida

        ''' <summary>
        ''' Batch version of the email handlers. Errors and completion are posted to the dispatcher
        ''' in the same way, but completion opens the slips and sends no email.
        ''' </summary>
        Public Sub OnBoletoBatchErrors(Erros As List(Of String))
            Dim Exibicao As New BoletoBatchErrorsDisplay()
            Exibicao.Errors = Erros
            Exibicao.Owner = Me
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Exibicao.HideBatchSpinner))
        End Sub

        Public Sub OnBoletoBatchGenerated(Boletos As Classe_Gera_Boletos)
            Dim Abertura As New BoletoOpenCallbacks()
            Abertura.Context = Me
            Abertura.BoletoGenerator = Boletos
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Abertura.OpenBoletosAndHide))
        End Sub

        ''' <summary>
        ''' A new updater per call keeps each queued progress update tied to the values it was
        ''' created with.
        ''' </summary>
        Public Sub OnBoletoBatchProgress(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer)
            Dim Progresso As New ProgressUpdater()
            Progresso.Percent = Porcentagem_Concluida
            Progresso.Current = Posicao_Atual
            Progresso.Total = Total
            Progresso.Owner = Me
            Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf Progresso.UpdateProgress))
        End Sub

        Friend Class BoletoBatchErrorsDisplay

            Public Errors As List(Of String)
            Public Owner As BoletoBatchHandlers

            Public Sub HideBatchSpinner()
                ' ShowBatchErrors is handed to the spinner hide as its callback, in the same way
                ' as the email flow.
                Modulo_Animacoes.Ocultar_Tela(Owner.Spinner, 50, 0, True, New Animacoes.Opacidade_CallBack(AddressOf ShowBatchErrors), False, Nothing)
            End Sub

            Public Sub ShowBatchErrors()
                If Errors.Count > 0 Then
                    Owner.Screen.Exibir_Dialogo("Atenção", "Ocorreram os seguintes erros:" & vbCrLf & vbCrLf & String.Join(vbCrLf, Errors), Owner.FocusControl, False, Nothing)
                Else
                    Owner.FocusControl.Focus()
                End If
            End Sub

        End Class

        Friend Class BoletoOpenCallbacks

            Public Context As BoletoBatchHandlers
            Public BoletoGenerator As Classe_Gera_Boletos

            Public Sub OpenBoletosAndHide()
                ' The generated slips open first; the spinner then fades out and focus goes back.
                BoletoGenerator.Abrir_Boletos()
                ' No callback is passed here. Focus is set right after the hide starts, without
                ' waiting for the fade to end.
                Modulo_Animacoes.Ocultar_Tela(Context.Spinner, 50, 0, True, Nothing, False, Nothing)
                Context.FocusControl.Focus()
            End Sub

        End Class

        Friend Class ProgressUpdater

            Public Percent As Integer
            Public Current As Integer
            Public Total As Integer
            Public Owner As BoletoBatchHandlers

            ''' <summary>
            ''' For example, 75, 3 and 4 display "75%" and "Gerando 3 de 4 boletos.".
            ''' </summary>
            Public Sub UpdateProgress()
                Owner.Spinner.Mensagem.Text = Percent & "%"
                Owner.Spinner.Mensagem_Auxilixar.Text = "Gerando " & Current & " de " & Total & " boletos."
            End Sub

        End Class

    End Class

#End Region

End Class
