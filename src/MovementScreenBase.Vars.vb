' Partial base for movement screens that turns clicks and controller events into screen actions.
' The receive flow runs in order: a button shows a wait spinner, a balloon checks permission and
' the financial tab and validates the payment, and then the save starts. Dialogs go to the
' innermost child movement screen when one is open. The stock balloon saves one stock detail per
' item. Operation and client/supplier swaps pass the same guards before their picker opens, over
' the shortcut screen when that screen is open.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Implements System.ComponentModel.INotifyPropertyChanged, ITela_Edicao_Local, ITela_Movimento, ITela_Pai_Menu_Fiscal

#Region "Controladores"

#End Region ' Controladores

#Region "Balao Informar Tipo Recebimento"

    ''' <summary>
    ''' Sets the text first so the balloon is never shown with an old message, then starts the
    ''' Animacao_Fade storyboard. FindResource throws if that resource key cannot be found.
    ''' </summary>
    Public Sub Mostra_Balao_Recebimento_Pagamento(Mensagem As String)

        Text_Mensagem_Financeiro.Text = Mensagem
        Balao_Informar_tipo_recebimento.Visibility = Visibility.Visible
        Dim Animacao As Storyboard = DirectCast(FindResource("Animacao_Fade"), Storyboard)
        Animacao.Begin()

    End Sub

    ''' <summary>
    ''' Clears the message and collapses the balloon, so it takes no layout space until
    ''' Mostra_Balao_Recebimento_Pagamento runs again.
    ''' </summary>
    Public Sub Esconde_Balao_Recebimento_Pagamento()

        Text_Mensagem_Financeiro.Text = ""
        Balao_Informar_tipo_recebimento.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Esse método é chamado logo após Realiza_Gravacao e deve ser usado para tratar as ações após o término.
    ''' </summary>
    Protected Overridable Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)

    End Sub

    ''' <summary>
    ''' Esse método é chamado logo antes de Realiza_Gravacao e deve ser usado para tratar as ações preliminares à gravação-
    ''' </summary>
    Protected Overridable Sub Iniciou_Realiza_Gravacao()

    End Sub


#End Region

#Region "Controladores_Eventos"

    ''' <summary>
    ''' Raised by the controller during a save that needs the exit date. Continuar_Gravacao is
    ''' reached from here only when the dialog's OK is pressed.
    ''' </summary>
    Private Sub _Controlador_Movimento_Chama_Tela_Data_Saida_NFe() Handles _Controlador_Movimento.Chama_Tela_Data_Saida_NFe

        If Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Modelo = "65" Then
            Exit Sub
        End If 'NFC-e não solicita data de saída

        If Ambiente.NFe.NFe_Solicitar_Data_Saida Then

            ' The dialog works on the controller's NFe movement controller, so the date is written
            ' where the resumed save reads it.
            Dim UC_Data_Saida_tela As New UC_Data_Saida(Controlador_Movimento.Controlador_Movimento_NFe)

            UC_Data_Saida_tela.WindowStartupLocation = WindowStartupLocation.CenterScreen

            ' Pressing OK in the date dialog resumes the save through the controller. When the
            ' setting is off, no dialog is shown and this handler does not call
            ' Continuar_Gravacao. OK closes the dialog first, as the batch sending's does.
            AddHandler UC_Data_Saida_tela.Pressionou_OK, Sub() UC_Data_Saida_tela.Close()
            ' Both handlers go on the same event and run in the order they were added, so the
            ' close happens before the save resumes.
            AddHandler UC_Data_Saida_tela.Pressionou_OK, AddressOf Controlador_Movimento.Continuar_Gravacao

            ' ShowDialog blocks until the window closes, so this handler does not return while the
            ' date is being chosen.
            UC_Data_Saida_tela.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' When the client/supplier search finishes, the details panel is switched on.
    ''' </summary>
    Private Sub _Controlador_Movimento_Concluiu_Acha1_Cli_For() Handles _Controlador_Movimento.Concluiu_Acha1_Cli_For

        Exibir_Detalhes_Cli_For = True

    End Sub

    ''' <summary>
    ''' When the operation search finishes, the operation details are switched on.
    ''' </summary>
    Public Sub _Controlador_Movimento_Concluiu_Acha1_Operacao() Handles _Controlador_Movimento.Concluiu_Acha1_Operacao

        Exibir_Detalhes_Operacao = True

    End Sub

    ''' <summary>
    ''' Passes the controller's change on under the name Exibir_Detalhe_Operacao, for whatever on
    ''' this screen depends on that property.
    ''' </summary>
    Public Sub _Controlador_Movimento_Exibir_Detalhe_Operacao_Mudou() Handles _Controlador_Movimento.Exibir_Detalhe_Operacao_Mudou

        Envia_Propriedade_Alterada("Exibir_Detalhe_Operacao")

    End Sub


    ''' <summary>
    ''' A Nothing error means the save succeeded, and nothing is shown. Both branches queue their
    ''' dialog on the screen's Dispatcher, so the UI is touched on its own thread.
    ''' </summary>
    Private Sub _Controlador_Movimento_Gravacao_Concluida(Erro As Exception) Handles _Controlador_Movimento.Gravacao_Concluida

        If Erro IsNot Nothing Then
            ' Compares exact types, so a subclass of Chave_Duplicada falls into Case Else.
            Select Case Erro.GetType

                Case GetType(JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada)

                    Me.Dispatcher.BeginInvoke(New UiCallback(AddressOf ShowSequenceErrorDialog))

                Case Else

                    ' Passes no callback, so Exibir_Dialogo uses its default callback,
                    ' Novo(False). After a general save error the screen is therefore reset, and
                    ' focus returns to the product search.
                    Me.Dispatcher.BeginInvoke(New UiCallback(
                    Sub()

                        'erro geral.
                        'se desejar tratar erros específicos deve trata-los acima.
                        Exibir_Dialogo("Erro", Erro.Message, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, True)

                    End Sub))

            End Select
        End If

    End Sub

#End Region ' Controladores_Eventos

#Region "LIMPAR"

    ''' <summary>
    ''' The interface entry and the button share one path.
    ''' </summary>
    Public Sub Limpar() Implements ITela_Movimento.Limpar

        B_Limpar_MouseUp()

    End Sub

    Public Sub B_Limpar_MouseUp()

        'Melhor pra adicionar campos não persistentes
        Me.B_Limpar.Focus()
        ' Focus moves to the clear button before the screen is reset to a new movement.
        Me.Novo(False, 0, False)

    End Sub

#End Region

#Region "Totais"

    ''' <summary>
    ''' A new totals view is built on each click from this screen's current state, shown over the
    ''' screen, and the opening is logged.
    ''' </summary>
    Private Sub B_Totais_MouseUp()

        _UC_Totais = New UC_Movimento_Totais(Me)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Totais, Me.Tela_Raiz, Me.Tela_Em_Si)

        Grava_Log_V2(Util.Log.[Enum].Acao_INTERMEDIARIO.Tela, "Abriu Tela de Totais", True, True)

    End Sub

#End Region

#Region "Confirma Fechar"

    '***************************************************************************
    '* Rotinas para Gravação dos Dados, Confirmação de Saída e Tecla de Atalho *
    '***************************************************************************

    Protected Overridable Sub Confirmou_Recebimento_Pagamento()
        ' As the checkout: the receipt confirmed, the movement is saved (its settlement with it).
        B_Gravar_MouseUp()
    End Sub

    ''' <summary>
    ''' Set by the screens whose confirmed receipt saves the movement first: once it is written and effected, the receipt
    ''' of the accounts its settlement wrote follows; cleared when that save ends.
    ''' </summary>
    Protected _Recibo_Apos_Gravar As Boolean

    ''' <summary>
    ''' Routed through the overridable hook, so a derived screen can replace the default of saving
    ''' the movement.
    ''' </summary>
    Private Sub _UC_Recebimento_Pagamento_Confirmou() Handles _UC_Recebimento_Pagamento.Confirmou
        Confirmou_Recebimento_Pagamento()
    End Sub

    ''' <summary>
    ''' With unsaved changes, the prompt defaults to "Não". Only the exact reply "Não" keeps the
    ''' screen open, so "Sim" or any other returned text lets it close. With no changes it closes
    ''' without asking.
    ''' </summary>
    Protected Overridable Function Confirma_Fechar_Tela() As Boolean

        If Controlador_Movimento.Movimento_Alterado Then
            Dim Texto, Resposta As String
            Texto = "Existem alterações não gravadas. Deseja sair assim mesmo?"
            Resposta = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", Texto, B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")
            Return (Resposta <> "Não")
        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' Método usado para definir se fechar a tela será permitido ou não.
    ''' </summary>
    ''' <returns>False impede o fechamento da tela. Se True, o processo de fechamento é iniciado e Confirma_Fechar_Tela() é chamado.</returns>
    ''' <remarks>Chamado pelo método Saida antes da validação de Confirma_Fechar_Tela().</remarks>
    Protected Overridable Function Permite_Fechar_Tela() As Boolean

        Return True

    End Function

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs)

        ' AndAlso skips the unsaved-changes prompt when Permite_Fechar_Tela already refused.
        e.Cancelar = Not (Permite_Fechar_Tela() AndAlso Confirma_Fechar_Tela())

        If Not e.Cancelar Then

            ' The checkout controller is optional. When it exists, it is told which movement (by
            ' Ordem) was closed.
            If Controlador_Movimento.Controlador_Checkout Is Nothing Then Exit Sub

            Controlador_Movimento.Controlador_Checkout.Fechou_Movimento(Controlador_Movimento.Linha.Ordem)

        End If

    End Sub

#End Region

#Region "Abas"

    ''' <summary>
    ''' Maps a click on a tab header's border or text to its tab. Clicks on anything else are
    ''' ignored.
    ''' </summary>
    Private Sub Grid_Host_MouseUp(sender As Object, e As MouseButtonEventArgs)

        If e.OriginalSource Is Nothing Then Exit Sub
        Dim Aba As Abas_Movimento

        If e.OriginalSource Is Border_ProdServ Or
            e.OriginalSource Is TextBlock_ProdServ Then
            Aba = Abas_Movimento.Prod_Serv
        ElseIf e.OriginalSource Is Border_Recebimento_Pagamento Or
            e.OriginalSource Is TextBlock_Recebimento Then
            Aba = Abas_Movimento.Recebimento
        ElseIf e.OriginalSource Is Border_Devolucao Or
            e.OriginalSource Is TextBlock_Devolucao Then
            Aba = Abas_Movimento.Devolucao
        ElseIf e.OriginalSource Is Border_Entrega Or
            e.OriginalSource Is TextBlock_Entrega Then
            Aba = Abas_Movimento.Entrega
        ElseIf e.OriginalSource Is Border_Frete Or
            e.OriginalSource Is TextBlock_Frete Then
            Aba = Abas_Movimento.Frete
        Else
            Exit Sub
        End If

        ' Enlarges the chosen tab, passing False as the second argument.
        Aumentar_Aba(Aba, False)

    End Sub

#End Region ' Abas

#Region "Rotinas Receber"

    ''' <summary>
    ''' The spinner is shown before the balloon starts. Every failing exit of the balloon's success
    ''' check hides it and sets the field back to Nothing.
    ''' </summary>
    Private Sub B_Receber_MouseUp()

        _Espera_Gravacao = New S9_Funcoes.Espera_Circular()

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Espera_Gravacao, Tela_Raiz, Tela_Em_Si)

        Balao_Receber.Iniciar()

    End Sub

#End Region ' Rotinas Receber

#Region "Balao Receber"

    ''' <summary>
    ''' Guard flag: once a receive has started the save, further confirmations of the balloon do
    ''' nothing.
    ''' </summary>
    Private Sub Balao_Receber_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Receber.Verifica_Sucesso

        If _Iniciado_Receber Then Exit Sub

        ' Asks for the Gravar permission when the movement is new and Editar when it already
        ' exists. On denial the spinner is hidden and nothing else happens.
        If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          Nome_Tela_Seguranca,
                                                                          If(Controlador_Movimento.Linha_Nova,
                                                                             S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Gravar,
                                                                             S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Editar),
                                                                          B_Gravar) Then
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Gravacao, 300, , , AddressOf MoveFocusNextInScreen)
            _Espera_Gravacao = Nothing
            Exit Sub
        End If

        e.Sucesso = True

        ' Reset here so the later check sees only what the financial tab preparation and change
        ' check set.
        _UC_Recebimento_Pagamento.Confirmar_Habilitado = False

        ' When the financial side is already effected, the tab preparation and payment validation
        ' are skipped and the flow goes straight to the save.
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro Then

            ' If switching to the receipt tab is not allowed, the receive stops with Sucesso False
            ' and focus moves on.
            If Validar_Troca_Aba(Abas_Movimento.Recebimento) Then

                Prepara_Aba_Financeiro()
                _UC_Recebimento_Pagamento.Verifica_Troco(True)

            Else

                'Não poder ir para aba financeiro
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Gravacao, 300, , , AddressOf MoveFocusToNextTarget)
                _Espera_Gravacao = Nothing
                e.Sucesso = False

                Exit Sub

            End If

        End If

        ' If the preparation left confirmation enabled, the receive stops here and the rest is
        ' left to the receipt tab.
        If _UC_Recebimento_Pagamento.Confirmar_Habilitado Then

            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Gravacao, 300, , , AddressOf MoveFocusToNextStep)
            _Espera_Gravacao = Nothing
            e.Sucesso = False
            Exit Sub

        End If

        ' What was typed must cover the total before the save starts: with nothing typed there is no settlement to effect.
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro Then
            ' Validar_Dados signals invalid input by throwing Campo_Incorreto. That case is shown
            ' in a small error dialog, and other exceptions are not caught here.
            Try
                _UC_Recebimento_Pagamento.Controlador.Validar_Dados()
            Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Gravacao, 300, , , AddressOf MoveFocusToNextStep)
                _Espera_Gravacao = Nothing
                e.Sucesso = False
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, B_Fechar_Titulo:=True, Cor_Fundo:=Tela_Saidas_V2_Cor_Erro, Tamanho_Dialogo:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno_Sem_Titulo)
                Exit Sub
            End Try
        End If

        ' The flag is set before the save so that the guard at the top blocks re-entry, and the
        ' balloon's closing animations are cancelled.
        _Iniciado_Receber = True
        e.Cancelar_Animacoes = True

        Realiza_Gravacao()

    End Sub

#End Region ' Balao Receber

#Region "Detalhe Cliente"


    ''' <summary>
    ''' Hovering the client or supplier panel swaps the left area to client details once. If that
    ''' detail view is already there, the handler returns without reloading it.
    ''' </summary>
    Private Sub StackPanel_Cliente_MouseEnter(sender As Object, e As MouseEventArgs) Handles Stackpanel_Cliente_Saida.MouseEnter,
                                                                                             Stackpanel_Fornecedor_Entrada.MouseEnter

        Dim Lista As IEnumerable(Of Object) = Grid_Espaco_Esquerda.Children.Cast(Of Object)().Where(AddressOf IsDetalhesClienteChild)

        If Lista.Count > 0 Then Exit Sub

        Trocar_Coringa(Of UC_Movimento_Detalhes_Cliente)(Nothing, Nothing)

        ' The photo is loaded into the header of the detail view that was just placed.
        Mostra_Foto_Cliente(_Detalhe_Cliente.Foto_Cabecalho, _Detalhe_Cliente.Grid_Foto_Cabecalho)

    End Sub

    ''' <summary>
    ''' Fetches the photo of the current client/supplier asynchronously. The helper receives the
    ''' target image, its grid and 0.35 as the maximum final height fraction, and this method does
    ''' not wait for it.
    ''' </summary>
    Private Async Sub Mostra_Foto_Cliente(Imagem_Alvo As System.Windows.Controls.Image, Grid_Alvo As System.Windows.Controls.Grid)

        Dim Porc_Max_Altura_Final = 0.35
        Dim Task_Verifica_Redimensiona_Imagem As Task = S9_Funcoes.Utilidades.Tentar_Exibir_Imagem(Fotos_Cli_For.Buscar_FotoAsync(Controlador_Movimento.Cli_For),
                                                                                                   Imagem_Alvo, Porc_Max_Altura_Final, Grid_Alvo)

    End Sub

    ''' <summary>
    ''' Same rule as the client panel: any of these summary panels swaps in the summary view, unless
    ''' it is already showing.
    ''' </summary>
    Private Sub StackPanel_Resumo_MouseEnter(sender As Object, e As MouseEventArgs) Handles Stackpanel_Operacao_Saida.MouseEnter,
                                                                                            StackPanel_Tabela_Precos_Saida.MouseEnter,
                                                                                            StackPanel_Vendedor_1.MouseEnter,
                                                                                            StackPanel_Vendedor_2.MouseEnter,
                                                                                            Stackpanel_Operacao_Entrada.MouseEnter,
                                                                                            StackPanel_Tabela_Precos_Entrada.MouseEnter

        Dim Lista As IEnumerable(Of Object) = Grid_Espaco_Esquerda.Children.Cast(Of Object)().Where(AddressOf IsDetalhesResumoChild)

        If Lista.Count > 0 Then Exit Sub

        Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)(Nothing, Nothing)

    End Sub


#End Region

#Region "Dialogo"

    ''' <summary>
    ''' The dialog is hosted in the last child movement screen found in the visual tree, and that
    ''' screen's focus target is used when the caller gave none. With no callback given, closing the
    ''' dialog resets the screen through Novo(False).
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String,
                              Mensagem As String,
                           Optional Retorno_Foco As System.Windows.UIElement = Nothing,
                           Optional Dialogo_Erro As Boolean = False,
                           Optional Callback As S9_Funcoes.Dialogo.CallBack_Opcional = Nothing)

        Dim Container = Tela_Raiz
        Dim Tela_Em_Si = Me.Tela_Em_Si

        Dim ITela_Fi = DirectCast(JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children_Recursivo(Tela_Raiz, GetType(ITela_Filha_Movimento)).LastOrDefault, ITela_Filha_Movimento)

        If ITela_Fi IsNot Nothing Then
            Container = ITela_Fi.Grid_Raiz
            Tela_Em_Si = ITela_Fi.Grid_Em_Si
            If Retorno_Foco Is Nothing Then Retorno_Foco = ITela_Fi.Retorno_Foco
        End If

        Dim Call_Back As S9_Funcoes.Dialogo.CallBack_Opcional = Nothing

        If Callback Is Nothing Then

            'manda o limpar como default.
            Call_Back = Sub() Novo(False)

        Else

            Call_Back = Callback

        End If

        S9_Funcoes.Dialogo.Exibir(Container, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, , , Nothing, Retorno_Foco, Call_Back, , , Dialogo_Erro)


    End Sub


    ''' <summary>
    ''' Same placement rule as Exibir_Dialogo, but with no default callback. The caller awaits the
    ''' closing arguments and decides what to do next.
    ''' </summary>
    Public Async Function Exibir_DialogoAsync(Titulo As String,
                                              Mensagem As String,
                                              Optional Retorno_Foco As System.Windows.UIElement = Nothing,
                                              Optional Dialogo_Erro As Boolean = False) As Task(Of S9_Funcoes.Dialogo_Concluido_EventArgs)


        Dim Container = Tela_Raiz
        Dim Tela_Em_Si = Me.Tela_Em_Si

        Dim ITela_Fi = DirectCast(JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children_Recursivo(Tela_Raiz, GetType(ITela_Filha_Movimento)).LastOrDefault, ITela_Filha_Movimento)

        If ITela_Fi IsNot Nothing Then
            Container = ITela_Fi.Grid_Raiz
            Tela_Em_Si = ITela_Fi.Grid_Em_Si
            If Retorno_Foco Is Nothing Then Retorno_Foco = ITela_Fi.Retorno_Foco
        End If
        Dim Args As S9_Funcoes.Dialogo_Concluido_EventArgs = Await S9_Funcoes.Dialogo.ShowDialogAsync(Container, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, , , Nothing, Retorno_Foco, Nothing, , , Dialogo_Erro)

        Return Args

    End Function

#End Region ' Dialogo

#Region "Balao Estoque"

    ''' <summary>
    ''' Hook run after stock is saved; the base does nothing.
    ''' </summary>
    Protected Overridable Sub Validar_Configuracoes_Apos_Efetivar_Estoque()

    End Sub

    ''' <summary>
    ''' Ignored while a stock effect is already under way.
    ''' </summary>
    Private Sub B_Estoque_MouseUp()

        If _Iniciado_Estoque Then Exit Sub

        Balao_Estoque.Iniciar()

    End Sub

    ''' <summary>
    ''' Cancels the balloon animations and starts the effect. Efetiva_Estoque is an Async Sub, so
    ''' this handler does not wait for it.
    ''' </summary>
    Private Sub Balao_Estoque_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Estoque.Verifica_Sucesso

        e.Cancelar_Animacoes = True

        Efetiva_Estoque()

    End Sub

    ''' <summary>
    ''' The base always allows the effect; derived screens can return False to stop it before
    ''' anything is saved.
    ''' </summary>
    Protected Overridable Async Function Verificar_Estoque_Ideal() As Task(Of Boolean)
        Return Await Task.FromResult(True)
        'não verificar nada na generica
    End Function

    ''' <summary>
    ''' Saves stock only after Verificar_Estoque_Ideal returns True. One detail is built per item
    ''' from the controller; items without a detail are skipped, and the others are saved one at a
    ''' time in list order.
    ''' </summary>
    Public Async Sub Efetiva_Estoque()

        Dim EstoqueDet As Estoque_Det

        Dim Retorno_Ideal As Boolean? = Await Verificar_Estoque_Ideal()

        If Retorno_Ideal Then


            For Each item_det In Controlador_Movimento.Controlador_Itens.Lista_Det

                EstoqueDet = Controlador_Movimento.Estoque_Det_De_Item(item_det)

                If EstoqueDet IsNot Nothing Then
                    EstoqueDet.Salva()
                    EstoqueDet = Nothing
                End If

            Next

            ' The hook runs only after every item has been handled.
            Validar_Configuracoes_Apos_Efetivar_Estoque()

        End If


    End Sub

#End Region ' Balao Estoque

#Region "Menu"

    ''' <summary>
    ''' A disabled screen never opens the menu. The save button takes focus before the Exibir_Menu
    ''' animation starts.
    ''' </summary>
    Private Sub Subir_Menu()

        If Not Tela_Em_Si.IsEnabled Then Exit Sub

        Dim Animacao As Storyboard = DirectCast(FindResource("Exibir_Menu"), Storyboard)

        B_Gravar.Focus()

        Animacao.Begin()

    End Sub

#End Region ' Menu

#Region "Transacao"

#Region "TROCA_OPERACAO"


    Public Sub Trocar_Operacao() Implements ITela_Movimento.Trocar_Operacao

        Button_Troca_Operacao_Click()

    End Sub

    ''' <summary>
    ''' Inicia processo de troca de operação.
    ''' </summary>
    Public Sub Button_Troca_Operacao_Click()

        ' The database connection is checked before any swap guard runs.
        Verifica_Conexao_Base_Dados()

        Troca_Operacao()

    End Sub

    ''' <summary>
    ''' Guards in order: already effected, setting forbids the change, the client's default
    ''' operation is required, then Validar_Momento_Troca. The first one that fails shows its
    ''' message or returns. For example, on an outgoing movement with EXIGE_OPERACAO_PADRAO_CLIENTE
    ''' on and the client's Ordem_Operacao_Padrao_Saida of 12, the swap is refused; with 0 it goes
    ''' on.
    ''' </summary>
    Public Sub Troca_Operacao()

        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse
           Controlador_Movimento.Linha.Efetivado_Financeiro Then

            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ter a operação alterada.")
            Exit Sub

        End If

        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_OPERACAO_PADRAO Then

            Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir alteração de operação.")
            Exit Sub

        End If

        If Controlador_Movimento.Configuracoes_Movimento.EXIGE_OPERACAO_PADRAO_CLIENTE Then

            If Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Entrada Then

                If Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Entrada <> 0 Then

                    Exibir_Dialogo("Atenção", "Essa tela está configurada para exigir operação padrão do fornecedor, não podendo ser alterada.")
                    Exit Sub

                End If

            ElseIf Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Operacao_Padrao_Saida <> 0 Then

                Exibir_Dialogo("Atenção", "Essa tela está configurada para exigir operação padrão do cliente, não podendo ser alterada.")
                Exit Sub

            End If

        End If

        If Not Validar_Momento_Troca(Tipo_Troca.Operacao, Button_Troca_Operacao) Then Exit Sub

        _UC_Troca_Operacao = Instancia_Troca_Operacao()

        ' The locals swap names: Tela_Em_Si holds the root and Tela_Raiz holds the content,
        ' matching the order in which Exibir_Tela takes its container and the part to disable.
        Dim Tela_Em_Si As System.Windows.Controls.Grid = Me.Tela_Raiz
        Dim Tela_Raiz As System.Windows.Controls.Grid = Me.Tela_Em_Si ' usar _ angulo pois raiz é raiz e troca de atalho fica em cima da raiz

        ' With the shortcut screen open, the shortcut's content is disabled instead and the
        ' picker's own containers are set to match.
        If Tela_Atalho_Troca_Aberta Then
            Tela_Raiz = _Tela_Atalhos_Troca.Tela_Em_Si
            _UC_Troca_Operacao.Container = Tela_Em_Si
            _UC_Troca_Operacao.Container_Desabilitar = Tela_Raiz
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Troca_Operacao, Tela_Em_Si, Tela_Raiz)

    End Sub

    ''' <summary>
    ''' Nothing means no operation was chosen. The log is written before the swap, so it records the
    ''' previous operation's name.
    ''' </summary>
    Private Sub _UC_Troca_Operacao_Concluiu_Troca(Operacao As Operacoes) Handles _UC_Troca_Operacao.Concluiu_Troca

        If Operacao Is Nothing Then Exit Sub

        Grava_Log_V2(Util.Log.[Enum].Acao_INTERMEDIARIO.Tela, $"Usada rotina Troca Operação. Operação trocada para: {Operacao.Nome} Operação anterior: {Controlador_Movimento.Controlador_Operacoes.Linha.Nome}", True, True)

        Try

            ' The product tab and financial tab are rebuilt after the controller swaps, and
            ' Trocou_Operacao is set only if every step succeeded.
            Controlador_Movimento.Troca_Operacao(Operacao)
            _UC_Movimento_Prod_Serv.Configurar(Me)
            Prepara_Aba_Financeiro()

            If Exibir_Detalhes_Operacao Then Icone_Atencao_Operacao_Saidas.Piscar()

            Controlador_Movimento.Trocou_Operacao = True

        Catch ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou

            ' A swap refused with a list of errors is shown as the error popup, anchored to the
            ' shortcut screen's back button when that screen is open.
            Exibir_Dialogo_Operacao(If(Tela_Atalho_Troca_Aberta, _Tela_Atalhos_Troca.B_Voltar, Button_Troca_Operacao), ex.Lista_Erros)

        Catch ex As Exception

            ' Any other failure goes through Exibir_Dialogo without a callback, so the default
            ' reset Novo(False) is passed along.
            Exibir_Dialogo("Atenção", ex.Message, If(Not Tela_Atalho_Troca_Aberta, _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ, _Tela_Atalhos_Troca.B_Voltar))

        End Try

    End Sub

    Protected Sub Exibir_Dialogo_Operacao(Foco As FrameworkElement, Erros As List(Of S9_Classes.Classe_Movimento.Erro_Troca_Operacao), Optional Callback As JaltaRioControls.JaltaRioPopup.DepoisMostrar = Nothing)

        ' The popup is built from this screen and the error list. It is kept in the field and
        ' shown with the optional callback.
        _Tela_Movimento_Erro_Troca_Operacao = Instanciar_Tela_Movimento_Erro_Troca_Operacao(Me, Erros)

        ' With the shortcut screen open, the error popup is anchored to the given element. For
        ' the Acabado operation type, it is anchored to the small-strip entry button. Otherwise
        ' it uses the regular swap button.
        _Tela_Movimento_Erro_Troca_Operacao.Mostrar(Me, If(Tela_Atalho_Troca_Aberta AndAlso Foco IsNot Nothing, Foco, If(Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Acabado, Button_Troca_Operacao_Entradas_Faixa_Pequena, Button_Troca_Operacao)), Callback)

    End Sub


#End Region ' TROCA_OPERACAO

#Region "TROCA_FORNECEDOR"

    Public Sub Trocar_Cliente() Implements ITela_Movimento.Trocar_Cliente

        Button_Troca_Cli_For_Click()

    End Sub

    ''' <summary>
    ''' The database connection is checked before the client/supplier swap guards run.
    ''' </summary>
    Public Sub Button_Troca_Cli_For_Click()

        Verifica_Conexao_Base_Dados()

        Chama_Tela_Troca_Cli_For()

    End Sub

    ''' <summary>
    ''' Inicia processo de troca de Cliente/Fornecedor.
    ''' </summary>
    Public Overridable Sub Chama_Tela_Troca_Cli_For()

        ' Same first two guards as the operation swap, with messages using the movement's
        ' entry/exit wording and the client/supplier title, followed by Validar_Momento_Troca.
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse
           Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já foi efetivada e não pode ser alterada.")
            Exit Sub
        End If

        If Not Controlador_Movimento.Configuracoes_Movimento.ALTERAR_CLI_FOR_PADRAO Then
            Exibir_Dialogo("Atenção", $"Essa tela está configurada para não permitir alteração de {Controlador_Movimento.Titulo_Cli_For}.")
            Exit Sub
        End If

        If Not Validar_Momento_Troca(Tipo_Troca.Cli_For, Button_Troca_Cli_For) Then Exit Sub

        ' The picker is created with False as its argument.
        _UC_Troca_Cli_For = Instancia_Troca_Cli_For(False)

        Dim Container As System.Windows.Controls.Grid = Me.Tela_Em_Si
        Dim Conteiner_Raiz As System.Windows.Controls.Grid = Me.Tela_Raiz

        ' With the shortcut screen open, the picker is hosted and disables within that screen's
        ' grids instead of this screen's.
        If Tela_Atalho_Troca_Aberta Then
            Container = _Tela_Atalhos_Troca.Tela_Em_Si
            Conteiner_Raiz = _Tela_Atalhos_Troca.Tela_Raiz
            _UC_Troca_Cli_For.Container = Conteiner_Raiz
            _UC_Troca_Cli_For.Container_Desabilitar = Container
        End If

        ' The picker's Cliente_Nome is given as the last argument to Exibir_Tela.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Troca_Cli_For, Conteiner_Raiz, Container, , , , , , , , _UC_Troca_Cli_For.Cliente_Nome)

    End Sub

#End Region


#End Region 'TRANSAÇÃO

End Class
