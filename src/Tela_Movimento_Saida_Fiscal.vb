' Runs the fiscal sales screen: an outgoing-movement screen whose sales are tied to a coupon open
' on the fiscal printer. The factory overrides supply fiscal versions of the controller, item
' grid, start panel and search screen. Right after the controller exists, its coupon-cancel, TEF
' and beneficiary events are routed to dialogs here. Closing the screen, picking another movement
' in the search and a failed save all call the controller's Cancela_Cupom_Fiscal.
' Controlador_Antes_Cancela_Cupom_Fiscal can veto that cancel through its ByRef flag, and
' _Ignorar_Aviso_Cupom_Sera_Cancelado suppresses its question. Payment confirmation closes the
' coupon before the base save chain runs.
Imports System.ComponentModel
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Funcoes.Seguranca
Imports System.Windows.Threading

Partial Public Class Tela_Movimento_Saida_Fiscal
    Inherits Tela_Movimento_Saida

#Region "Variáveis"
    'True se o usuário cancelar e já tiver o aviso de cupom cancelado.
    Private _Ignorar_Aviso_Cupom_Sera_Cancelado As Boolean = False
    ''' <summary>
    ''' Holds the configuration screen built by Chama_Tela_Configuracoes; it is replaced by a new
    ''' instance on each opening.
    ''' </summary>
    Private _Tela_Configuracoes As Tela_Saidas_Configuracoes_Principal_Fiscal
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Casting the base controller is valid because Instancia_Controlador creates a
    ''' Classe_Movimento_Saida_Tela_Saida_Fiscal. A controller of any other type would make
    ''' DirectCast throw InvalidCastException.
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida_Fiscal
        Get
            Return DirectCast(MyBase.Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida_Fiscal)
        End Get
    End Property

    ''' <summary>
    ''' The caption depends only on the screen type: "PV (F11)" for PreVenda_Fiscal and "DAV/PV
    ''' (F11)" for every other type.
    ''' </summary>
    Public Overrides ReadOnly Property Titulo_Botao_Busca As String
        Get
            If Tipo_Tela = Telas_Movimento.PreVenda_Fiscal Then
                Return "PV (F11)"
            Else
                Return "DAV/PV (F11)"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean
        Get
            ' Any current cash register with a nonzero Ordem blocks changing the default register.
            ' Only Ordem 0 lets the base class decide.
            If Ambiente.Caixa_Atual.Ordem <> 0 Then
                Return False
            Else
                Return MyBase.Permite_Alterar_Caixa_Padrao
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Both constructors pass True to the base and register the same two handlers. Antes_Fechar
    ''' hooks the header's before-close routed event so that an open coupon is dealt with before the
    ''' screen closes.
    ''' </summary>
    Public Sub New(Tipo_Tela As Telas_Movimento)
        MyBase.New(True, Tipo_Tela)
        Me.AddHandler(JaltaRioCabecalho.Antes_FecharEvent, New ControleTelaEventHandler(AddressOf Antes_Fechar))
        AddHandler Me.Loaded, AddressOf Tela_Movimento_Saida_Fiscal_Loaded
    End Sub

    Public Sub New()
        MyBase.New(True)
        Me.AddHandler(JaltaRioCabecalho.Antes_FecharEvent, New ControleTelaEventHandler(AddressOf Antes_Fechar))
        AddHandler Me.Loaded, AddressOf Tela_Movimento_Saida_Fiscal_Loaded
    End Sub

    ''' <summary>
    ''' This factory is what makes the DirectCast in Controlador_Movimento hold. The current screen
    ''' type is passed so the controller knows whether it serves a sale or a pre-sale.
    ''' </summary>
    Protected Overrides Function Instancia_Controlador() As Classe_Movimento
        Return New Classe_Movimento_Saida_Tela_Saida_Fiscal(_Tipo_Tela)
    End Function

    ''' <summary>
    ''' The base hook runs first so the controller is fully set up before these subscriptions. From
    ''' then on, the controller raises these events to ask this screen for confirmations, status
    ''' text and the beneficiary dialog.
    ''' </summary>
    Protected Overrides Sub Instanciou_Controlador_Movimento(Controlador As Classe_Movimento)
        MyBase.Instanciou_Controlador_Movimento(Controlador)

        AddHandler Controlador_Movimento.Antes_Cancela_Cupom_Fiscal, AddressOf Controlador_Antes_Cancela_Cupom_Fiscal
        AddHandler Controlador_Movimento.TEF_Confirmar_Acao_Usuario, AddressOf TEF_Confirmar_Acao_Usuario
        AddHandler Controlador_Movimento.TEF_Tentar_Novamente_Impressao, AddressOf TEF_Tentar_Novamente_Impressao
        AddHandler Controlador_Movimento.TEF_Informar_Status, AddressOf TEF_Informar_Status
        AddHandler Controlador_Movimento.Chama_Tela_Entidade_Beneficiaria, AddressOf Chama_Tela_Entidade_Beneficiaria
    End Sub

    ''' <summary>
    ''' Shows a modal window for choosing the entity that receives the change. Its DataContext is
    ''' the payment-forms controller, so the window edits that controller's current line. ShowDialog
    ''' blocks until the OK handler or the user closes the window.
    ''' </summary>
    Protected Sub Chama_Tela_Entidade_Beneficiaria()
        Dim UC_Beneficente As New UC_Informa_Beneficente
        UC_Beneficente.WindowStartupLocation = WindowStartupLocation.CenterScreen
        AddHandler UC_Beneficente.Pressionou_OK,
            Sub()
                ' The chosen beneficiary value is converted to Integer and stored on the current
                ' payment line. The line is then written with Gravar_Linha before the window
                ' closes, so a cancelled window leaves the line untouched.
                Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Linha.Ordem_Entidade_Beneficiaria_Troco = CInt(Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Detalhe_Entidade_Beneficiaria.Valor_Salvar)
                Me.Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Gravar_Linha()
                UC_Beneficente.Close()
            End Sub
        UC_Beneficente.DataContext = Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento
        UC_Beneficente.ShowDialog()
    End Sub

    Protected Overrides Function Instanciar_UC_Movimento_Prod_Serv() As UC_Movimento_Prod_Serv
        Return New UC_Movimento_Prod_Serv_Saida_Fiscal
    End Function

    ''' <summary>
    ''' The initial seller and the note model do not come from the caller. The seller is the
    ''' configured ORDEM_VENDEDOR1_PADRAO and the model is always the Venda_Normal code; the other
    ''' arguments are passed through unchanged.
    ''' </summary>
    Protected Overrides Function Instanciar_Tela_Inicio(Tela_Pai As MovementScreenBase, Ordem_Operacao_Inicial As Integer, Ordem_Cli_For_Inicial As Long, Ordem_Vendedor_Inicial As Integer, Ordem_Tabela_Inicial As Integer, Ordem_Vendedor2_Inicial As Integer, Ordem_Comissionado_Inicial As Integer, Cod_Modelo_Nota As String, Cod_Indicador_Presencial As String) As MovimentoInicioControl
        Return New UC_Movimento_Inicio_Fiscal(DirectCast(Tela_Pai, Tela_Movimento_Saida), Ordem_Operacao_Inicial, Ordem_Cli_For_Inicial, Controlador_Movimento.Configuracoes_Movimento.ORDEM_VENDEDOR1_PADRAO, Ordem_Tabela_Inicial, Ordem_Vendedor2_Inicial, Ordem_Comissionado_Inicial, CStr(Ler_Codigo(Tipo_Modelo_Nota.Venda_Normal)), Cod_Indicador_Presencial)
    End Function

    Protected Overrides Function Instanciar_Tela_Busca(Controlador_Busca As Classe_Movimento, Permite_Checkout As Boolean) As MovementSearchScreen
        Return New Tela_Movimento_Busca_Saida_Fiscal(Controlador_Busca, Tela_Raiz, Tela_Em_Si, Permite_Checkout)
    End Function

    ''' <summary>
    ''' Builds and opens the fiscal movement search. It narrows the search controller's filters to
    ''' the fiscal operation types and to clients only, then wires the template switch and the
    ''' result handler before calling Abrir_Selecao. The Controlador argument must be the fiscal
    ''' controller, or the DirectCast below throws.
    ''' </summary>
    Public Overrides Sub Buscar_Movimento(Container_Raiz As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Controlador As Classe_Movimento, Exibir_Grade_Prod_Serv As Boolean, Optional Permite_Salvar_Filtros As Boolean = True)
        Dim Controlador_Fiscal_Atual As Classe_Movimento_Saida_Tela_Saida_Fiscal = DirectCast(Controlador, Classe_Movimento_Saida_Tela_Saida_Fiscal)
        Dim UC_Botoes_Adicionais As UC_Movimento_Busca_Botoes_Adicionais_Fiscal

        ' With Somente_Cadastro off, the title becomes "DAV / DAV-OS / Pré-Vendas - Busca"; with
        ' it on, it stays "Pré-Vendas - Busca".
        Dim Titulo_Busca As String = "Pré-Vendas - Busca"
        If Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
            Titulo_Busca = "DAV / DAV-OS / " & Titulo_Busca
        End If

        Dim Busca_Simples As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal)
        Dim UC_Basico As New UC_Movimento_Busca_Filtro_Basico_Saida_Fiscal(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal)

        ' When filters cannot be saved, the save and clear buttons of the basic filter are hidden.
        If Not Permite_Salvar_Filtros Then
            UC_Basico.B_Gravar.Visibility = Visibility.Collapsed
            UC_Basico.B_Limpar.Visibility = Visibility.Collapsed
        End If

        UC_Botoes_Adicionais = New UC_Movimento_Busca_Botoes_Adicionais_Fiscal

        ' The second template name, "Busca_Completa_Movimento_Fiscal", is the one the
        ' Alterou_Template handler below tests for. The extra item-grid content is created only
        ' when Exibir_Grade_Prod_Serv is True.
        Busca_Simples = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal)(
            Titulo_Busca, New String() {"Busca_Simples_Movimento_Fiscal", "Busca_Completa_Movimento_Fiscal"},
            "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", UC_Basico, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
            UC_Botoes_Adicionais,
            True, Nothing, False, Ambiente.Versao_Shop.Normal, Controlador_Fiscal_Atual,
            New UC_Movimento_Busca_Filtro_Cabecalho_Saida_Fiscal(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal),
            If(Exibir_Grade_Prod_Serv, New UC_Movimento_Busca_Conteudo_Adicional(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Tela_Movimento_Saida_Fiscal), Nothing),
            "Movimento_Saida_Fiscal", Nothing
            )
        ' The additional buttons in the search hand DAV-OS editing and PV cancelling to the
        ' screen's own routines.
        AddHandler UC_Botoes_Adicionais.Alterar_DAV_OS, AddressOf Conclui_Importar_Pre_Venda_Fiscal
        AddHandler UC_Botoes_Adicionais.Cancelar_PV, AddressOf Cancelar_PV_Fiscal


        ' Every listed operation type is switched off on the search controller's filters. DAV and
        ' DAV-OS are switched off too when only registration (Somente_Cadastro) is active;
        ' otherwise they keep their current value.
        With Controlador_Fiscal_Atual.Controlador_Filtros
            If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
                .Tipo_Operacao_DAV = False
                .Tipo_Operacao_DAV_OS = False
            End If
            .Tipo_Operacao_Venda = False
            .Tipo_Operacao_Transferencia = False
            .Tipo_Operacao_Ajuste_Estoque = False
            .Tipo_Operacao_Gratis = False
            .Tipo_Operacao_Orcamento_Venda = False
            .Tipo_Operacao_Devolucao_Fornecedor = False
            .Tipo_Operacao_Reserva_Mercadorias = False
            .Tipo_Operacao_Venda_Entrega_Futura = False
            .Tipo_Operacao_Pedido_Venda = False
            .Tipo_Operacao_Outros = False
            .Tipo_Operacao_Consignacao = False
            .Tipo_Operacao_Devolucao_Produtos_Consignados = False
            .Tipo_Operacao_Venda_Produtos_Consignados = False
            .Tipo_Operacao_Entrega_VEF = False
        End With

        ' The party filter keeps only the client type on, so the search lists movements of
        ' clients.
        With Controlador_Fiscal_Atual.Controlador_Cli_For.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        AddHandler Busca_Simples.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                ' The full template shows results in a wrap panel. The list is started lazily on
                ' first use when it has no source yet, then its default view is refreshed so the
                ' new layout is applied. Reseta_7_Segundos runs on each switch to this template.
                If Nome_Template = "Busca_Completa_Movimento_Fiscal" Then
                    Busca_Simples.Buscar.Reseta_7_Segundos()
                    Dim Panel_Template As ItemsPanelTemplate = CType(Busca_Simples.FindResource("ItemsPanel_WrapPanel"), ItemsPanelTemplate)
                    If Panel_Template IsNot Nothing Then Busca_Simples.ListBox_Busca.ItemsPanel = Panel_Template

                    If Busca_Simples.ListBox_Busca.ItemsSource Is Nothing Then
                        Busca_Simples.Controlador.Inicia_Lista_Editavel(Nothing)
                    End If
                    Busca_Simples.Usar_Wrap_Panel = True
                    CollectionViewSource.GetDefaultView(Busca_Simples.ListBox_Busca.ItemsSource).Refresh()
                Else
                    ' Any other template falls back to the stack panel; a Nothing resource leaves
                    ' the panel unchanged.
                    Dim Panel_Template = CType(Busca_Simples.FindResource("ItemsPanel_Stack"), ItemsPanelTemplate)
                    If Panel_Template Is Nothing Then Exit Sub
                    Busca_Simples.ListBox_Busca.ItemsPanel = Panel_Template
                End If
            End Sub

        AddHandler Busca_Simples.Terminou_Pesquisa,
             Sub(Cancelado As Boolean, Entidade_Selecionada As View_Movimento_Pesquisa)
                 ' A cancelled search, or one without a selection, only matters when the screen
                 ' holds a saved sale (Ordem not 0, operation Venda). In that case the screen is
                 ' cleared with Novo so that sale is not left on screen.
                 If Cancelado OrElse Entidade_Selecionada Is Nothing Then
                     If Controlador.Linha.Ordem <> 0 AndAlso Controlador.Controlador_Operacoes.Linha.Tipo = Ler_Codigo(Enumerador.Operacao_Saida.Venda) Then
                         Me.Novo(False, 0, False)
                     End If
                 Else
                     Dim Erros As Dictionary(Of Movimento_Item, Exception)
                     ' In import mode, the chosen movement's items are copied into the current one
                     ' and nothing is selected. Items that fail come back keyed to their exception
                     ' and are listed in a dialog.
                     If Busca_Simples.Controlador.Busca_Importacao_Itens Then
                         Erros = Nothing
                         Try
                             Erros = Controlador_Movimento.Importar_Itens(Busca_Simples.Controlador.Controlador_Itens.Lista, Busca_Simples.Controlador.Controlador_Cli_For.Linha)
                         Catch enie As S9_Excecao.Excecoes.Movimento.Nenhum_Item_Para_ImportarException
                             ' With no items to import, a warning is shown and Erros stays
                             ' Nothing, so the error list is skipped. Other exceptions propagate.
                             Me.Exibir_Dialogo("Atenção", enie.Message, Retorno_Foco)
                         End Try
                         If Erros IsNot Nothing AndAlso Erros.Count > 0 Then
                             UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros,
                                                                         Me.Tela_Raiz,
                                                                         Me.Tela_Em_Si,
                                                                         "Itens não importados",
                                                                         Retorno_Foco)
                         End If
                     Else
                         ' Before loading the chosen movement, a coupon still open on the printer
                         ' is cancelled, unless only registration (Somente_Cadastro) is active.
                         ' Any exception from the printer check or the cancel stops here without
                         ' selecting. A refused cancel (False) still reaches the Selecionar call
                         ' after the Try.
                         Try
                             If Not Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then
                                 If Impressora_Fiscal.Instancia.Cupom_Aberto Then
                                     If Controlador_Fiscal_Atual.Cancela_Cupom_Fiscal() Then
                                         Me.Selecionar(Entidade_Selecionada.Ordem)
                                     End If
                                 End If
                             End If
                         Catch ex As Exception
                             Dialogo_Modal.Mostrar("Erro", ex.Message)
                             Exit Sub
                         End Try
                         Me.Selecionar(Entidade_Selecionada.Ordem)
                     End If
                 End If
             End Sub
        ' Opens the search built above. Retorno_Foco receives focus in both focus positions when
        ' the search ends.
        Busca_Simples.Abrir_Selecao(Container_Raiz,
                                    Container_Desabilitar,
                                    Retorno_Foco,
                                    "",
                                    Nothing,
                                    Retorno_Foco,
                                    False,
                                    True,
                                    False,
                                    False,
                                    True)
    End Sub

#Region "Eventos"
    Private Sub Tela_Saidas_V2_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        'Funciona como Handled = True perdendo ao perder o foco.
        'Isso ajuda a contornar os problemas do comportamento padrão do wpf para teclas pressionadas/liberadas
        'Exemplo: Apaga a letra F quando o usuário digita Alt+F
        e.Handled = True
        ' Modifier state is read from the keyboard device rather than the event args, so each key
        ' press sees the modifiers held at that moment.
        Dim Teclou_Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Teclou_Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Dim Teclou_Shift As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift

        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey. For Alt+A,
        ' Tecla is therefore Key.A.
        Dim Tecla = If(e.Key = Key.System, e.SystemKey, e.Key)

        'Ignora qualquer e.handled e os eventos depois desta procedure quando a tela já estiver fechando ou está bloqueada para gravação
        If Not Me.Tela_Em_Si.IsEnabled Then
            e.Handled = False
            Exit Sub
        End If

        ' Only Ctrl+A does anything here, and only while the cash-drawer button is enabled. Every
        ' branch ends with Handled False, so the key keeps routing to the focused control.
        ' Example: Ctrl+A gives Teclou_Control True and Tecla Key.A, so the drawer opens. Alt+A
        ' gives Key.A but no Control, so nothing happens.
        Select Case Tecla
            Case Key.A
                If Teclou_Control AndAlso B_Abrir_Gaveta.IsEnabled Then
                    B_Abrir_Gaveta_MouseUp()
                    e.Handled = False
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' The screen may close only when no coupon is open or the open coupon was cancelled.
    ''' </summary>
    Public Function Pode_Fechar() As Boolean
        Return Cancela_Cupom_Fiscal_Se_Aberto()
    End Function

    ''' <summary>A coupon left open on the printer is cancelled through the controller (its question and permission); False when refused.</summary>
    Protected Overrides Function Cancela_Cupom_Fiscal_Se_Aberto() As Boolean
        ' OrElse short-circuits, so the controller is not called when no coupon is open.
        Return Not Impressora_Fiscal.Instancia.Cupom_Aberto OrElse Controlador_Movimento.Cancela_Cupom_Fiscal()
    End Function

    Private Sub Antes_Fechar(sender As Object, e As ControleTelaEventArgs)
        ' Setting Cancelar stops the header from closing the screen whenever the coupon could not
        ' be cancelled.
        e.Cancelar = Not Pode_Fechar()
    End Sub

    Protected Overrides Function Confirma_Fechar_Tela() As Boolean
        ' A sale screen closes only after the fiscal check in Verifica_Comunicacao_Fiscal passes.
        ' A pre-sale screen uses the base rule.
        If _Tipo_Tela = Telas_Movimento.Saida_Fiscal Then
            If Not Me.Verifica_Comunicacao_Fiscal() Then
                Return False
            Else
                Return True
            End If
        Else
            Return MyBase.Confirma_Fechar_Tela
        End If
    End Function

    ''' <summary>
    ''' Runs before the controller cancels a coupon; setting Continuar to False vetoes the cancel.
    ''' </summary>
    Public Sub Controlador_Antes_Cancela_Cupom_Fiscal(ByRef Continuar As Boolean)
        'Dialogo de confirmação só é exibido se o usuário já não tiver a opção de ignorar.
        If Not Me._Ignorar_Aviso_Cupom_Sera_Cancelado Then
            Dim Titulo As String = "ATENÇÃO"
            ' The question names the coupon by the printer's current COO, and "Não" is the default
            ' button.
            Dim Mensagem As String = "O Cupom Fiscal " & CStr(Impressora_Fiscal.Instancia.COO) & " será cancelado." & vbNewLine & "Deseja Continuar?"
            Dim Resposta As String = Dialogo_Modal.Mostrar(Titulo, Mensagem, Me.B_Limpar, New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não")
            If Resposta = "Não" Then
                Continuar = False
                Exit Sub
            End If
        End If

        ' The permission check runs even when the warning is suppressed, so the automatic cancel
        ' after a failed save also needs VENDAS_PODE_CANCELAR_CUPOM_FISCAL.
        If Not Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_CANCELAR_CUPOM_FISCAL("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar Cupom Fiscal.") Then
            Dialogo_Modal.Mostrar("Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar Cupom Fiscal.", Retorna_Objeto_Foco_Aba_Atual)
            Continuar = False
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Shows a TEF message the operator must acknowledge; the call returns only after the modal
    ''' dialog closes.
    ''' </summary>
    Public Sub TEF_Confirmar_Acao_Usuario(Mensagem As String)
        Dialogo_Modal.Mostrar("Atenção", Mensagem)
    End Sub

    Public Sub TEF_Informar_Status(Mensagem As String)
        ' The wait overlay's auxiliary line shows TEF progress. An empty or whitespace-only
        ' message hides the line instead of leaving a blank gap.
        Espera_Gravacao.Mensagem_Auxilixar.Visibility = If(String.IsNullOrWhiteSpace(Mensagem),
                                                            Visibility.Collapsed,
                                                            Visibility.Visible)
        Espera_Gravacao.Mensagem_Auxilixar.Text = Mensagem
    End Sub

    Public Sub TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
        Dim Resposta As String = Dialogo_Modal.Mostrar("TEF", "Houve um erro na impressão do cupom. Tentar novamente?", , New String() {"Sim", "Não"})
        ' Only the answer "Sim" sets Continuar to True; any other answer stops the reprint
        ' attempts.
        Continuar = Resposta = "Sim"
    End Sub

    Public Sub Mostra_Mensagem(Mensagem As String)
        ' BeginInvoke queues the dialog on the screen's dispatcher and returns at once. This lets
        ' callers on other threads report a message without waiting for the user.
        Dispatcher.BeginInvoke(New UiCallback(Sub() Dialogo_Modal.Mostrar("ATENÇÃO", Mensagem)))
    End Sub

    Protected Overrides Sub Realiza_Gravacao()
        ' A DAV-OS first asks for its extra data, and the base save runs only when that panel
        ' reports Gravou. Every other operation saves straight away.
        Dim Operacao As Enumerador.Operacao_Saida = Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao)
        If Operacao = Enumerador.Operacao_Saida.DAV_OS Then
            Dim UC_Dados_DAV_OS = New UC_Movimento_Dados_DAV_OS(Controlador_Movimento.Controlador_DAV)
            AddHandler UC_Dados_DAV_OS.Gravou, Sub() MyBase.Realiza_Gravacao()
            AddHandler UC_Dados_DAV_OS.Cancelou,
                Sub()
                    ' Cancelling the DAV-OS panel undoes the save start: the wait overlay is
                    ' hidden, the failure balloon is shown and _Iniciado_Gravacao is cleared so a
                    ' new save can begin.
                    Ocultar_Tela(Espera_Gravacao, 300, 0, True, Nothing, False, Nothing)
                    Balao_Gravar.Exibir_Falha()
                    _Iniciado_Gravacao = False
                End Sub
            Exibir_Tela(UC_Dados_DAV_OS, Tela_Raiz, Tela_Em_Si)
        Else
            MyBase.Realiza_Gravacao()
        End If
    End Sub

    Protected Overrides Sub Transforma_Movimento_Em_Venda_Fiscal()
        MyBase.Transforma_Movimento_Em_Venda_Fiscal()
        ' When only registration (Somente_Cadastro) is active, the conversion stops after the base
        ' step and no operation import starts.
        If Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro Then Exit Sub

        Inicia_Importar_Operacao()
    End Sub

#End Region

#Region "Métodos Sobrescritos"

    Protected Overrides Sub Verifica_Conexao_Base_Dados()
        ' The switch to the offline database happens only when all three conditions hold: not
        ' already offline, the main connection fails, and an offline connection string is set. The
        ' global flag is set before the controllers change connection.
        If Not Ambiente.Sistema.Instancia.Utilizando_Base_Offline AndAlso
           Not Controlador_Movimento.Existe_Conexao(Ambiente.Banco_Dados.Conexao_Shop9) AndAlso
           Not String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9_Offline) Then
            Ambiente.Sistema.Instancia.Utilizando_Base_Offline = True
            Controlador_Movimento.Trocar_Conexao_Controladores(Ambiente.Banco_Dados.Conexao_Shop9_Offline)
        End If
    End Sub

    Protected Overrides Sub Abrir_Tela_Atalhos_Troca()
        MyBase.Abrir_Tela_Atalhos_Troca()
        'Monta Atalhos
        With Me._Tela_Atalhos_Troca
            ' All nine change buttons are hidden first, and then the subset for the screen type is
            ' shown. Saida_Fiscal shows six, including observations. PreVenda_Fiscal shows five,
            ' without observations. For any other type, Botoes keeps the full array, so all nine
            ' become visible again.
            Dim Botoes As JaltaRioButton() = {.Trocar_Cliente, .Trocar_Comissionado, .Trocar_Modelo_Nota, .Trocar_Observacoes, .Trocar_Operacao, .Trocar_Presencial,
                                               .Trocar_Tabela_Preco, .Trocar_Vendedor_1, .Trocar_Vendedor_2}
            For Each B In Botoes
                B.Visibility = Visibility.Collapsed
            Next
            Select Case Me.Tipo_Tela
                Case Telas_Movimento.Saida_Fiscal
                    Botoes = {.Trocar_Cliente,
                              .Trocar_Operacao,
                              .Trocar_Vendedor_1,
                              .Trocar_Vendedor_2,
                              .Trocar_Comissionado,
                              .Trocar_Observacoes
                              }
                Case Telas_Movimento.PreVenda_Fiscal
                    Botoes = {.Trocar_Cliente,
                              .Trocar_Operacao,
                              .Trocar_Vendedor_1,
                              .Trocar_Vendedor_2,
                              .Trocar_Comissionado
                              }
            End Select
            For Each B In Botoes
                B.Visibility = Visibility.Visible
            Next
        End With
    End Sub

    Protected Overrides Sub Exibir_Tela_Atalho()
        'PVs do fiscal não possuem atalho no zoom.
        If Me.Tipo_Tela = Telas_Movimento.PreVenda_Fiscal Then
            Exit Sub
        End If
        MyBase.Exibir_Tela_Atalho()
        'Monta Atalhos
        With Tela_Atalho
            ' Ten buttons are hidden, and Saida_Fiscal then shows five of them: boleto, two carnê
            ' kinds, invoice and NF-e sending. Any other type reaching this point keeps the full
            ' array and shows all ten.
            Dim Botoes As JaltaRioButton() = {.B_Boleto, .B_Carne, .B_Carne_Cod,
                                               .B_Enviar_Email, .B_Enviar_nfce,
                                               .B_Enviar_nfe, .B_Enviar_Ticket_Email,
                                               .B_Fatura, .B_Folha_Despacho, .B_Ticket}
            For Each B In Botoes
                B.Visibility = Visibility.Collapsed
            Next
            Select Case Me.Tipo_Tela
                Case Telas_Movimento.Saida_Fiscal
                    Botoes = {.B_Boleto, .B_Carne, .B_Carne_Cod,
                              .B_Fatura, .B_Enviar_nfe}
            End Select
            For Each B In Botoes
                B.Visibility = Visibility.Visible
            Next
        End With
    End Sub

    Protected Overrides Sub Finalizou_Realiza_Gravacao(Sucesso As Boolean)
        MyBase.Finalizou_Realiza_Gravacao(Sucesso)
        'Cancela cupom se salvou tudo menos a sequência principal (caso de erros de estoque e financeiro
        If Not Sucesso AndAlso Not Me.Controlador_Movimento.Linha.Efetivado_Financeiro AndAlso Me.Controlador_Movimento.Cupom_Fechado AndAlso Not Me.Controlador_Movimento.Linha_Cupom.Documento_Cancelado Then
            Me._Ignorar_Aviso_Cupom_Sera_Cancelado = True
            Me.Controlador_Movimento.Cancela_Cupom_Fiscal()
            Me._Ignorar_Aviso_Cupom_Sera_Cancelado = False
            Dialogo_Modal.Mostrar("Atenção", "O cupom fiscal foi fechado mas a saída não foi efetivada. Este cupom foi cancelado.", Retorna_Objeto_Foco_Aba_Atual)
        End If
        ' A successful PV_TEF or DAV_OS clears the screen with Novo, because nothing more is done
        ' with it here.
        If Sucesso AndAlso (Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao) = Enumerador.Operacao_Saida.PV_TEF _
        Or Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao) = Enumerador.Operacao_Saida.DAV_OS) Then

            Novo(False, 0, False)
        End If
    End Sub

    Protected Overrides Sub Pos_Gravacao_Exibir_Tela_Atalho(e As JaltaRio_Funcoes.Chamadas_Assincronas_Args)
        ' The fiscal screen skips the post-save zoom step. Chamar_Proxima must still be called, or
        ' the asynchronous post-save chain would stop at this step.
        e.Chamar_Proxima()
    End Sub

    Protected Overrides Sub Pos_Gravacao_Impressao_Ticket(e As JaltaRio_Funcoes.Chamadas_Assincronas_Args)
        ' Outside the corporate mode, no ticket is printed and the chain moves on.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            e.Chamar_Proxima()
            Exit Sub
        End If
        Dim Pagto_Efetivado As Boolean = Controlador_Movimento.Linha.Efetivado_Financeiro
        ' The chain continues from Acao_Apos_Ticket once the ticket flow ends. Auto-print uses the
        ' configured layout whose Ordem equals FISCAL_ORDEM_TICKET. If no layout matches, the
        ' one-element list holds Nothing.
        Me.Acao_Apos_Ticket = Sub() e.Chamar_Proxima()
        If Pagto_Efetivado AndAlso CType(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento.FISCAL_IMPRIMIR_TICKET_AUTOMATICAMENTE Then
            Busca_Basico_Ticket_Selecionou_Entidade((New Layout_Impressao() _
                                                    {CType(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento.Lista_Layout_Configuravel_Ticket.FirstOrDefault(Function(F) F.Ordem = CType(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento.FISCAL_ORDEM_TICKET)}).ToList)
        Else
            e.Chamar_Proxima()
        End If
    End Sub

    Protected Overrides Sub Pos_Gravacao_Aviso_Carga_Tributaria(e As JaltaRio_Funcoes.Chamadas_Assincronas_Args)
        ' The tax-burden notice is skipped on this screen; the chain just continues.
        e.Chamar_Proxima()
    End Sub


    Protected Overrides Sub Confirmou_Recebimento_Pagamento()
        ' A coupon sale is written only once its coupon was paid and closed in the printer.
        If Not Modulo_Movimento_Saida.Fechar_Cupom_Fiscal(Me, Controlador_Movimento) Then Exit Sub
        ' The drawer opens by itself only for a Venda whose financial side is effective and when
        ' ABRIR_GAVETA_AUTOMATICAMENTE is set.
        If Me.Controlador_Movimento.Linha.Efetivado_Financeiro AndAlso Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao) = Enumerador.Operacao_Saida.Venda AndAlso Controlador_Movimento.Configuracoes_Movimento.ABRIR_GAVETA_AUTOMATICAMENTE Then
            Impressora_Fiscal.Instancia.Abre_Gaveta()
        End If
        MyBase.Confirmou_Recebimento_Pagamento()
    End Sub

    ''' <summary>
    ''' Returns True when no coupon needs attention. The fiscal document line counts only in the
    ''' Banco or Entre_Telas state with a coupon open, and then the result is the cancel outcome.
    ''' Any exception is shown in a dialog and returns False, which blocks closing.
    ''' </summary>
    Protected Function Verifica_Comunicacao_Fiscal() As Boolean
        Try
            If Controlador_Movimento.Controlador_Documentos_Fiscais.Situacao_Linha = Situacao_Linha.Banco _
            OrElse Controlador_Movimento.Controlador_Documentos_Fiscais.Situacao_Linha = Situacao_Linha.Entre_Telas Then
                If Impressora_Fiscal.Instancia.Cupom_Aberto Then
                    Return Controlador_Movimento.Cancela_Cupom_Fiscal()
                End If
            End If
            Return True
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Métodos Sobrescritos de Busca e Troca de Entidade"

    Public Overrides Sub Chama_Tela_Troca_Cli_For()
        ' Impressora_Fiscal.Configurado is tested before Instancia is used. Thanks to AndAlso, an
        ' unconfigured printer is never queried for an open coupon.
        If Me.Tipo_Tela = Telas_Movimento.Saida_Fiscal AndAlso Impressora_Fiscal.Configurado AndAlso Impressora_Fiscal.Instancia.Cupom_Aberto() Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é possível trocar o cliente com o cupom fiscal aberto.", , , , , , , Button_Troca_Cli_For)
        Else
            MyBase.Chama_Tela_Troca_Cli_For()
        End If
    End Sub

    ''' <summary>
    ''' The edit is blocked without view permission on Cli_For, or once stock or financial is
    ''' effective. A walk-in (Cliente_Balcao) client gets the client-data panel here; other clients
    ''' use the base editor.
    ''' </summary>
    Protected Overrides Sub Edita_Cli_For()
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cli_For", Classe_Segurancas.Tipo_Funcao.Visualizar, Me.Button_Editar_Detalhe_Cli_For) Then
            Exit Sub
        End If
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse
            Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Exibir_Dialogo("Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser alterada.", , False)
            Exit Sub
        End If
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
            Dim Campos_Obrigatorios As ClientDataControl.Campos = ClientDataControl.Campos.Nenhum
            Dim Operacao As Enumerador.Operacao_Saida = Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao)

            ' Required fields depend on the operation. DAV_OS and PV_TEF need document and name.
            ' PV needs the document only above the branch limit: with a limit of 1000 and a total
            ' of 1200, Documento is required, while a total of 900 requires nothing.
            Select Case Operacao
                Case Enumerador.Operacao_Saida.DAV_OS, Enumerador.Operacao_Saida.PV_TEF
                    Campos_Obrigatorios = ClientDataControl.Campos.Documento Or ClientDataControl.Campos.Nome
                Case Enumerador.Operacao_Saida.PV
                    If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                        Campos_Obrigatorios = ClientDataControl.Campos.Documento
                    End If
            End Select

            Dim UC = New ClientDataControl(Me, Campos_Obrigatorios, Me._Exibir_Endereco_Completo_Dados_Cliente_Balcao)
            Dim Controlador As Classe_Movimento_Saida_Tela_Saida_Fiscal = Controlador_Movimento
            AddHandler UC.Fechou_Tela,
                Sub()
                    Try
                        ' When Verificar_Dados_Cliente returns True, DAV_OS and PV_TEF always show
                        ' the warning and discard the movement with Novo. PV does so only above
                        ' the limit. All remaining paths end with focus on product entry.
                        If Me.Verificar_Dados_Cliente() Then
                            Select Case Operacao
                                Case Enumerador.Operacao_Saida.DAV_OS, Enumerador.Operacao_Saida.PV_TEF, Enumerador.Operacao_Saida.PV
                                    If Operacao = Enumerador.Operacao_Saida.DAV_OS _
                                    Or Operacao = Enumerador.Operacao_Saida.PV_TEF Then
                                        Dialogo_Modal.Mostrar("Atenção", "Para DAV / DAV-OS é obrigatório informar o CPF/CNPJ e nome do cliente.")
                                        Me.Novo(False, 0, False)
                                        Exit Sub
                                    ElseIf Operacao = Enumerador.Operacao_Saida.PV Then
                                        If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                                            Dialogo_Modal.Mostrar("Atenção", "Para Pré-Vendas com valores maiores que R$" & Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor & " é obrigatório informar o CPF/CNPJ do cliente.")
                                            Me.Novo(False, 0, False)
                                            Exit Sub
                                        End If
                                    Else
                                        Me.Setar_Foco_ProdServ()
                                        Exit Sub
                                    End If
                            End Select
                        End If
                        Me.Setar_Foco_ProdServ()
                    Catch ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou
                        ' A failed operation change shows its error list on the operation button
                        ' and discards the movement, just like any other exception here.
                        Me.Exibir_Dialogo_Operacao(Me.Button_Troca_Operacao, ex.Lista_Erros, Nothing)
                        Me.Novo(False, 0, False)
                    Catch ex As Exception
                        Dialogo_Modal.Mostrar("Atenção", ex.Message)
                        Me.Novo(False, 0, False)
                    End Try
                End Sub
            Exibir_Tela(UC, Me.Tela_Raiz, Me.Tela_Em_Si)
        Else
            MyBase.Edita_Cli_For()
        End If
    End Sub

    Public Overrides Sub Chama_Tela_Configuracoes(Container_Raiz As System.Windows.Controls.Grid, Container_Desabilitar As System.Windows.Controls.Grid)
        If Not Classe_Permissoes_Telas_Configuracao.VENDAS_SAIDAS Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , , , Retorna_Objeto_Foco_Aba_Atual)
        Else
            ' The configuration screen edits the controller's Configuracoes_Movimento and is kept
            ' in _Tela_Configuracoes before being shown.
            Me._Tela_Configuracoes = New Tela_Saidas_Configuracoes_Principal_Fiscal(Me, CType(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Configuracoes_Movimento)
            Configura_Tela_Configuracoes(_Tela_Configuracoes)
            Exibir_Tela(Me._Tela_Configuracoes, Container_Raiz, Container_Desabilitar)
        End If
    End Sub
#End Region

#Region "Métodos de implementação de interface"
    Protected Overrides Sub Antes_Calcula_Acrescimo_Desconto()
        ' On the sale screen, an addition or discount is refused with an exception when the fiscal
        ' printer does not answer. The base step runs only after the check passes.
        If Me._Tipo_Tela = Telas_Movimento.Saida_Fiscal Then
            If Not Impressora_Fiscal.Instancia.Verifica_Comunicacao(False) Then
                Throw New Exception("Alteração não permitida. ECF sem comunicação.")
            End If
        End If

        MyBase.Antes_Calcula_Acrescimo_Desconto()
    End Sub

    Private Sub B_Cancelar_C_F_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Cancelar_C_F.MouseUp
        Try
            ' The screen is cleared only when the cancel returned True. Exceptions are shown with
            ' focus returned to the current tab.
            If Controlador_Movimento.Cancela_Cupom_Fiscal Then
                B_Limpar_MouseUp()
            End If
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub

    Private Sub B_Abrir_Gaveta_MouseUp() Handles B_Abrir_Gaveta.MouseUp
        ' Also reached through Ctrl+A in the PreviewKeyDown handler.
        Impressora_Fiscal.Instancia.Abre_Gaveta()
    End Sub

#End Region

    Protected Overrides Sub Verificar_Permissao_Enviar_NFe()
        ' NF-e sending is refused with an exception until the financial side is effective; only
        ' then do the base checks run.
        If Not Controlador_Movimento.Linha.Efetivado_Financeiro Then Throw New Exception("O envio de NF-e é permitido apenas para sequências efetivadas.")
        MyBase.Verificar_Permissao_Enviar_NFe()
    End Sub

    Private Sub Tornar_Collapsed(Elemento As FrameworkElement)
        Elemento.SetBinding(VisibilityProperty, CStr(Nothing))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Hides six controls that the fiscal screen does not use: search, print, e-mail, copy,
    ''' documents and user switch.
    ''' </summary>
    Protected Overridable Sub Esconde_Campos_Fiscal()
        B_Buscar.Visibility = Visibility.Collapsed
        Me.Combo_Impressao.Visibility = Visibility.Collapsed
        Combo_Email.Visibility = Visibility.Collapsed
        Combo_Copiar_Saida.Visibility = Visibility.Collapsed
        B_Documentos.Visibility = Visibility.Collapsed
        B_Trocar_Usuario.Visibility = Visibility.Collapsed
    End Sub

    Protected Overrides Function Validar_Momento_Troca(Tipo As MovementScreenBase.Tipo_Troca, Retorno_Foco As Control) As Boolean
        'Se já lançou item não pode trocar
        If Tipo = MovementScreenBase.Tipo_Troca.Operacao Then
            ' The operation cannot change once any item is on the list; other change types follow
            ' the base rules.
            If Me.Controlador_Movimento.Controlador_Itens.Lista_Tem_Registros Then
                Exibir_Dialogo("Atenção", "Não é possível trocar a Operação após o lançamento de itens.", Retorna_Objeto_Foco_Aba_Atual)
                Return False
            End If
            Return True
        Else
            Return MyBase.Validar_Momento_Troca(Tipo, Retorno_Foco)
        End If
    End Function

    Protected Overrides Sub Novo_Base()
        MyBase.Novo_Base()
        ' A manual consumer note is prepared for the new movement when the branch shows it with
        ' the coupon and the current operation uses NF_Manual_Fiscal. The warning flag is cleared
        ' so the next coupon cancel asks again.
        If Ambiente.Fiscal.Geral.Instancia.Mostra_NF_Manual_Junto_Cupom AndAlso Me.Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal Then
            Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
        End If
        Me.Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)(Nothing, Nothing)
        Me._Ignorar_Aviso_Cupom_Sera_Cancelado = False
    End Sub

    Protected Overrides Sub Validar_Movimento()
        MyBase.Validar_Movimento()
        ' With a manual consumer note, the date, series, subseries and number must all be filled.
        ' They are checked in that order, and the first missing one throws
        ' Campo_Obrigatorio_Branco.
        If Ambiente.Fiscal.Geral.Instancia.Mostra_NF_Manual_Junto_Cupom Then
            If Me.Controlador_Movimento.Linha.NF_Manual_Fiscal Then
                If Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Data_Emissao IsNot Nothing Then
                Else
                    Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Emissão Consumidor", "O campo 'Data Nota' deve ser preenchido.")
                End If
                If Not String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Serie) Then
                Else
                    Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Série Consumidor", "O campo 'Série' deve ser preenchido.")
                End If
                If Not String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.SubSerie) Then
                Else
                    Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("SubSérie Consumidor", "O campo 'SubSérie' deve ser preenchido.")
                End If
                If Not String.IsNullOrEmpty(Me.Controlador_Movimento.Controlador_Documentos_Fiscais.Nota_Consumidor.Numero) Then
                Else
                    Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nota Consumidor", "O campo 'Nota' deve ser preenchido.")
                End If
            End If
        End If
    End Sub
End Class
