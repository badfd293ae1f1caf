' Base for the WPF movement screen. The constructor builds the controller through
' Instancia_Controlador and assembles sub-controls, choosing them by whether the movement is an
' Entrada or a Saida. It also routes the controller's permission and function validation events to
' modal release dialogs. On Loaded it mounts the fiscal menu once, then either shows the start
' control or opens the products/services tab directly. When the start control raises
' Novo_Movimento, Nova_Movimentacao copies the chosen operation, customer, sellers and price table
' into the controller, prepares the screen and hides the start control. Overridable factories and
' empty hooks let subclasses replace the fiscal send screens, the DANFE class and the customer
' messages.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados.Funcionarios_Caixas_Padrao

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements ITela_Pai_Menu_Fiscal
    Implements INotifyPropertyChanged
    Implements ITela_Movimento
    Implements ITela_Edicao_Local

#Region "Propriedades/Eventos"

#Region "Propriedades"

    ''' <summary>
    ''' Two-level decision: when the movement configuration has ORDEM_CAIXA_PADRAO set, its
    ''' ALTERAR_CAIXA_PADRAO flag decides alone. Otherwise the per-employee default-register table
    ''' decides, and only when there is a current register. No register, or no matching row, means
    ''' the change is allowed.
    ''' </summary>
    Public Overridable ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean Implements S9_Telas.ITela_Movimento.Permite_Alterar_Caixa_Padrao
        Get
            If Controlador_Movimento.Configuracoes_Movimento.ORDEM_CAIXA_PADRAO Then
                Return Controlador_Movimento.Configuracoes_Movimento.ALTERAR_CAIXA_PADRAO
            Else
                If Ambiente.Caixa_Atual.Ordem Then
                    ' Opens a fresh context per read and disposes it at End Using, so nothing is
                    ' cached between calls. Every read of the property queries the database again.
                    Using Contexto = S9_Classe_Dados.S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                        ' Matches on current user, current branch and current register together.
                        ' For example, user 5, branch 1 and register 3 with a row holding
                        ' Permite_Alterar False yields False. FirstOrDefault returns Nothing when
                        ' no row matches.
                        Dim Linha = (From F In Contexto.Set(Of S9_Classe_Dados.Funcionarios_Caixas_Padrao)()
                                     Where F.Ordem_Funcionario = CType(Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Ordem AndAlso
                                                    F.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem AndAlso
                                                    F.Ordem_Caixa = Ambiente.Caixa_Atual.Ordem
                                     Select New With {.Permite_Alterar = F.Permite_Alterar}).FirstOrDefault
                        If Linha Is Nothing Then
                            Return True
                        Else
                            Return Linha.Permite_Alterar
                        End If
                    End Using
                Else
                    Return True
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Expose the XAML grids through ITela_Movimento, so other code can host overlays on this
    ''' screen without knowing its layout.
    ''' </summary>
    Public ReadOnly Property Grid_Raiz As Grid Implements S9_Telas.ITela_Movimento.Grid_Raiz
        Get
            Return Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Grid_Em_Si As Grid Implements S9_Telas.ITela_Movimento.Grid_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

#End Region

#Region "Controle de Exceções"

#Region "Protegidos"

#Region "Propriedades"

    Protected ReadOnly Property Tela_Atalho_Troca_Aberta As Boolean
        Get
            ' True only while the shortcut screen exists and is still a child of Tela_Raiz. A
            ' screen that was built and then removed counts as closed.
            Return _Tela_Atalhos_Troca IsNot Nothing AndAlso Tela_Raiz.Children.Contains(_Tela_Atalhos_Troca)
        End Get
    End Property
    ''' <summary>
    ''' The controller may raise this off the UI thread, so the call re-enters itself through
    ''' Dispatcher.Invoke. Because Invoke is synchronous and ShowDialog is modal, the raising thread
    ''' resumes only after the dialog closes, and whatever the dialog did with e is then visible to
    ''' it.
    ''' </summary>
    Protected Overridable Sub Validar_Permissao_Especifica(e As S9_Classes.Permissoes_Movimento_Validar_EventArgs)
        If Not Dispatcher.CheckAccess Then
            Dispatcher.Invoke(Sub() Validar_Permissao_Especifica(e))
        Else
            Dim Tela = New Tela_Liberar_Movimento_Permissoes(Controlador_Movimento.Permissoes_Movimento.Tela, e)
            Tela.Cabecalho.Text = "Liberar " & Controlador_Movimento.Entrada_Saida
            Tela.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Same thread-marshalling and modal pattern as the permission check, but the dialog receives
    ''' only the event args.
    ''' </summary>
    Protected Overridable Sub Validar_Funcao_Especifica(e As S9_Classes.Funcao_Movimento_Validar_EventArgs)
        If Not Dispatcher.CheckAccess Then
            Dispatcher.Invoke(Sub() Validar_Funcao_Especifica(e))
        Else
            Dim Tela = New Tela_Liberar_Movimento_Funcao(e)
            Tela.Cabecalho.Text = "Liberar " & Controlador_Movimento.Entrada_Saida
            Tela.ShowDialog()
        End If
    End Sub

#End Region

#End Region

#Region "Métodos"

    ''' <summary>
    ''' NFC-e and NF-e share Tela_Enviar_NFe; only the Identificacao_Documento argument tells them
    ''' apart. Overrides must keep returning that type.
    ''' </summary>
    Protected Overridable Function Instancia_Tela_Enviar_NFCe(Container_Raiz As System.Windows.Controls.Grid, Container_Desabiltar As System.Windows.Controls.Grid) As Tela_Enviar_NFe
        Return New Tela_Enviar_NFe(Container_Raiz, Container_Desabiltar, Identificacao_Documento.NFCe)
    End Function

    Protected Overridable Function Instancia_Tela_Enviar_SAT(Container_Raiz As System.Windows.Controls.Grid, Container_Desabiltar As System.Windows.Controls.Grid) As Tela_Enviar_SAT
        Return New Tela_Enviar_SAT(Container_Raiz, Container_Desabiltar)
    End Function

    Protected Overridable Function Instancia_Tela_Enviar_NFe(Container_Raiz As System.Windows.Controls.Grid, Container_Desabiltar As System.Windows.Controls.Grid) As Tela_Enviar_NFe
        Return New Tela_Enviar_NFe(Container_Raiz, Container_Desabiltar, Identificacao_Documento.NFe)
    End Function

    Protected Overridable Function Instancia_Tela_Enviar_NFSe(Container_Raiz As System.Windows.Controls.Grid, Container_Desabiltar As System.Windows.Controls.Grid) As Tela_Enviar_NFSe
        Return New Tela_Enviar_NFSe(Container_Raiz, Container_Desabiltar, Identificacao_Documento.NFSe)
    End Function

    ''' <summary>
    ''' Factory hook for the DANFE implementation, typed as the interface so subclasses can
    ''' substitute their own.
    ''' </summary>
    Protected Overridable Function Instancia_Classe_Danfe() As S9_Classes.IClasse_Danfe
        Return New S9_Classes.Classe_Danfe()
    End Function

    ''' <summary>
    ''' Empty hook called once, right after the controller is created and before Nova_Linha.
    ''' Overrides can configure the controller before its first line exists.
    ''' </summary>
    Protected Overridable Sub Instanciou_Controlador_Movimento(Controlador As S9_Classes.Classe_Movimento)

    End Sub

#End Region

#End Region

#Region "Construtores/Destrutores"
    ''' <summary>
    ''' Constructor chain: New() means Usar_Tela_Inicio True, which in turn uses the PADRAO screen
    ''' type.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Reacts only to sources that are neither toggle buttons nor JaltaRioComboBox. The first
    ''' mouse-up on an element records it and subscribes Mouse_Deixou_Obj to its MouseLeave. Any
    ''' later mouse-up on an element still in the collection is marked handled and goes no further.
    ''' </summary>
    Private Sub FrameworkElement_MouseUp(sender As Object, e As RoutedEventArgs)
        If Not TypeOf (e.OriginalSource) Is ToggleButton Then
            If Not TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioComboBox Then
                If _Dicionario_Elementos.Contains(e.OriginalSource) Then
                    e.Handled = True
                Else
                    AddHandler DirectCast(e.OriginalSource, FrameworkElement).MouseLeave, AddressOf Mouse_Deixou_Obj
                    _Dicionario_Elementos.Add(DirectCast(e.OriginalSource, FrameworkElement))
                End If
            End If
        End If
    End Sub

    Public Sub New(Usar_Tela_Inicio As Boolean)
        Me.New(Usar_Tela_Inicio, Telas_Movimento.PADRAO)
    End Sub
    ''' <summary>
    ''' Reads Children(0), so it must run after InitializeComponent. Clearing drops every child of
    ''' Grid_Conteudo, leaving only that first grid, now inside the Viewbox.
    ''' </summary>
    Private Sub Aplicar_ViewBox_Telas_Shop9()
        Dim Grid_Interno As Grid = Me.Grid_Conteudo.Children(0)

        Me.Grid_Conteudo.Children.Clear()

        Dim Viewbox As New Viewbox

        ' Fixing the grid at 1024x730 gives the Viewbox a constant design size. Uniform stretch
        ' then scales the whole layout while keeping that aspect ratio.
        Grid_Interno.Height = 730 'Tamanho Original
        Grid_Interno.Width = 1024 'Tamanho Original

        Viewbox.Child = Grid_Interno
        Viewbox.Stretch = System.Windows.Media.Stretch.Uniform
        Me.Grid_Conteudo.Children.Add(Viewbox)
    End Sub

    Public Sub New(Usar_Tela_Inicio As Boolean, Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento)
        InitializeComponent()
        If Ambiente.Usuario_Atual.Instancia.Redimensionar_Telas_Shop9 Then
            Aplicar_ViewBox_Telas_Shop9()
        End If
        ' Order matters below. The controller must exist before Nova_Linha, before the payment
        ' control (which reads Ordem_Caixa_Padrao) and before the Entrada/Saida checks that choose
        ' sub-controls.
        _Tipo_Tela = Tipo_Tela

        _Controlador_Movimento = Instancia_Controlador()
        Instanciou_Controlador_Movimento(_Controlador_Movimento)
        _Controlador_Movimento.Nova_Linha()
        ' The screen itself is the binding source for its XAML; the detail panels created later
        ' bind to the controller instead.
        DataContext = Me 'Passa o contexto que será usado para modificações (DataContext)
        Me.Usar_Tela_Inicio = Usar_Tela_Inicio
        'Observa o clique para continuar a ação
        AddHandler Grid_Host.MouseUp, AddressOf Grid_Host_MouseUp

        ' Alt+Up runs OnMenuUpExecuted through a command binding on this control.
        Dim Comando_Troca_Aba As New RoutedCommand
        Comando_Troca_Aba.InputGestures.Add(New KeyGesture(Key.Up, ModifierKeys.Alt))
        'Chamadas atalhos do teclado
        CommandBindings.Add(New CommandBinding(Comando_Troca_Aba, AddressOf OnMenuUpExecuted))

        'Varios métodos de criação de telas, um para cada parte delas
        Cria_UC_Prod_Serv()

        ' The payment control starts from the controller's default register.
        Cria_UC_Recebimento_Pagamento(_Controlador_Movimento.Ordem_Caixa_Padrao)

        ' Only exits get the delivery address control and only entries get the freight control.
        ' The visibility block further down hides the matching stack panels.
        If Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida Then

            _UC_Endereco_Entrega = New DeliveryAddressView

            _UC_Endereco_Entrega.Configurar(Me)

            Grid_Host_Entrega.Children.Add(_UC_Endereco_Entrega)
        End If

        If Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada Then

            _UC_Frete_Entrada = New FreteEntradaControl

            _UC_Frete_Entrada.Configurar(Me)

            Grid_Host_Frete.Children.Add(_UC_Frete_Entrada)
        End If

        ' Called after the controller and sub-controls exist, because it subscribes to events on
        ' Controlador_Movimento.Permissoes_Movimento.
        Carregar_Handlers_Controlador_Movimento()

        ' The three detail panels start hidden and fully transparent, then are stacked in the same
        ' left grid. The product panel has no DataContext until something assigns one.
        _Detalhe_Resumo = New UC_Movimento_Detalhes_Resumo(Me) With {.Opacity = 0, .Visibility = Windows.Visibility.Hidden, .DataContext = _Controlador_Movimento}

        _Detalhe_Cliente = New UC_Movimento_Detalhes_Cliente() With {.Opacity = 0, .Visibility = Windows.Visibility.Hidden, .DataContext = _Controlador_Movimento}
        _Detalhe_Prod_Serv = New MovimentoDetalhesProduto() With {.Opacity = 0, .Visibility = Windows.Visibility.Hidden, .DataContext = Nothing}


        _Permissoes_Email = Instanciar_Permissoes_Email()


        'Adiciona os detalahdos para a movimentação.
        Grid_Espaco_Esquerda.Children.Add(_Detalhe_Resumo)
        Grid_Espaco_Esquerda.Children.Add(_Detalhe_Cliente)
        Grid_Espaco_Esquerda.Children.Add(_Detalhe_Prod_Serv)

        ' Raised after DataContext is set, so bindings on Entrada_Saida_Enum re-evaluate with the
        ' final movement type.
        Controlador_Movimento.Envia_Propriedade_Alterada("Entrada_Saida_Enum")

        If Controlador_Movimento.Entrada_Saida_Enum = Tipo_Movimento.Entrada Then
            StackPanel_Devolucao.Visibility = Visibility.Collapsed
            StackPanel_Entrega.Visibility = Visibility.Collapsed
        Else
            StackPanel_Frete.Visibility = Visibility.Collapsed
        End If

        ' PreviewMouseUp tunnels, so OriginalSource is the innermost element under the mouse, not
        ' necessarily the combo itself. That is why the handler filters out toggle buttons and
        ' JaltaRioComboBox sources.
        AddHandler Combo_Outras_Opcoes.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_Desconto.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_Copiar_Saida.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_Email.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_Impressao.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_NFe.PreviewMouseUp, AddressOf FrameworkElement_MouseUp
        AddHandler Combo_Cupom_Fiscal.PreviewMouseUp, AddressOf FrameworkElement_MouseUp

    End Sub

    ''' <summary>
    ''' Overridable so subclasses can attach different or extra handlers. An override that skips the
    ''' base leaves the validation events without the release dialogs.
    ''' </summary>
    Protected Overridable Sub Carregar_Handlers_Controlador_Movimento()
        AddHandler Controlador_Movimento.Permissoes_Movimento.Validar_Permissao, AddressOf Validar_Permissao_Especifica
        AddHandler Controlador_Movimento.Permissoes_Movimento.Validar_Funcao, AddressOf Validar_Funcao_Especifica
    End Sub

    Private Sub Tela_Movimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control is re-added to the visual tree. The flag keeps
        ' Menu_Fiscal from being added a second time, which would give it a second parent.
        If _popupVisibleFlag Then Exit Sub
        _popupVisibleFlag = True
        Grid_Host_Menu_Fiscal.Children.Add(Menu_Fiscal)

        Verificar_Necessidade_Tela_Inicio()
        Tela_Aviso_Contingencia_Movimento.Exibir(Tela_Raiz, Tela_Em_Si)

        ' Handles ButtonBase.ClickEvent on the list box, so clicks bubbling up from buttons inside
        ' its items all reach one handler.
        Listbox_Documentos_Fiscais.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Listbox_Documentos_Fiscais_Selecionou_Modelo))

        ' Uses And, not AndAlso, so both conditions are always evaluated. When a sale runs in
        ' fiscal mode, the menu items below and the consumer-note grid are collapsed.
        If Controlador_Movimento.Tipo_Operacao = S9_Ambiente.Enumerador.Tipos_Operacao.VENDA And Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Item_Importar_XML.Visibility = Visibility.Collapsed
            Item_Gerar_Arquivo_Transferencia.Visibility = Windows.Visibility.Collapsed
            Importar_Arquivo_Transferencia.Visibility = Visibility.Collapsed
            Item_Importar_Itens_OS.Visibility = Windows.Visibility.Collapsed
            Item_Importar_Itens_Transferencia.Visibility = Windows.Visibility.Collapsed
            Item_Data_Acerto_Emprestimo.Visibility = Visibility.Collapsed
            Item_Informacao_NFCE.Visibility = Visibility.Collapsed
            Item_Transforma_Orcamento_Saida.Visibility = Visibility.Collapsed
            Item_Sangria.Visibility = Windows.Visibility.Collapsed
            Item_Informacoes_Exportacao.Visibility = Windows.Visibility.Collapsed
            Item_Fechar_Dia.Visibility = Visibility.Collapsed
            Item_Pedido_Compra_Junta_Pedido.Visibility = Visibility.Collapsed
            Item_Pedido_Compra_Recebimento_Parcial.Visibility = Visibility.Collapsed
            Item_Pedido_Venda_Entrega.Visibility = Visibility.Collapsed
            Item_Transforma_Pedido_Compra.Visibility = Visibility.Collapsed
            Item_Abrir_Reserva.Visibility = Visibility.Collapsed

            Grid_Nota_Ao_Consumidor.Visibility = Visibility.Collapsed
            Item_Carne_Cod_Barras.Visibility = Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' With the start screen, the movement's data comes from its Novo_Movimento event. Without it,
    ''' the screen opens directly on the products/services tab.
    ''' </summary>
    Protected Overridable Sub Verificar_Necessidade_Tela_Inicio()
        If Usar_Tela_Inicio Then
            Chama_Tela_Inicio()
        Else
            Aumentar_Aba(Abas_Movimento.Prod_Serv, False)
        End If
    End Sub

    Protected Sub Chama_Tela_Inicio()
        ' Seeds the start control with the movement configuration's default operation,
        ' customer/supplier, price table, invoice model and presence indicator, plus the current
        ' user's Ordem.
        _UC_Movimento_Inicio = Instanciar_Tela_Inicio(Me, Controlador_Movimento.Configuracoes_Movimento.ORDEM_OPERACAO_PADRAO, Controlador_Movimento.Configuracoes_Movimento.ORDEM_CLI_FOR_PADRAO, Ambiente.Usuario_Atual.Instancia.Ordem, Controlador_Movimento.Configuracoes_Movimento.ORDEM_TABELA_PADRAO, 0, 0, Controlador_Movimento.Configuracoes_Movimento.MODELO_NOTA_PADRAO, Controlador_Movimento.Configuracoes_Movimento.INDICADOR_PRESENCIAL_PADRAO)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me.UC_Movimento_Inicio, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Operation and customer are switched only when they differ from the controller's current
    ''' ones, which avoids reloading them. Sellers and the commissioned person are set only when
    ''' their Ordem is non-zero.
    ''' </summary>
    Private Sub Nova_Movimentacao(Ordem_Operacao As Integer, Ordem_Cli_For As Long, Ordem_Vendedor_1 As Integer, Codigo_Vendedor_1 As Integer, Nome_Vendedor_1 As String, Ordem_Tabela_Preco As Integer, Nome_Tabela_Preco As String, Ordem_Vendedor_2 As Integer, Codigo_Vendedor_2 As Integer, Nome_Vendedor_2 As String, Ordem_Comissionado As Integer, Codigo_Comissionado As Integer, Nome_Comissionado As String, Ordem_Caixa As Integer) Handles _UC_Movimento_Inicio.Novo_Movimento
        Controlador_Movimento.Linha.Ordem_Tabela_Preco = Ordem_Tabela_Preco
        _Ordem_Vendedor_Inicial = Ordem_Vendedor_1
        If Controlador_Movimento.Controlador_Operacoes.Linha.Ordem <> Ordem_Operacao Then
            Controlador_Movimento.Controlador_Operacoes.Acha1(Function(O) O.Ordem = Ordem_Operacao)
        End If
        ' Copies the operation's manual-invoice flag into the line only when the flag is set. When
        ' the fiscal settings also show manual invoices with the receipt, the consumer note is
        ' initialised.
        If Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal Then
            Controlador_Movimento.Linha.NF_Manual_Fiscal = Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal
            If Controlador_Movimento.Controlador_Operacoes.Linha.NF_Manual_Fiscal And Ambiente.Fiscal.Geral.Instancia.Mostra_NF_Manual_Junto_Cupom Then
                Controlador_Movimento.Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
            End If
        End If
        If Controlador_Movimento.Linha.Ordem_Cli_For <> Ordem_Cli_For Then
            Controlador_Movimento.Inicia_Cli_For(CInt(Ordem_Cli_For))
        End If
        ' The sellers and commissioned chosen are the movement's: its controllers hold them for each next item.
        If Ordem_Vendedor_1 <> 0 Then Controlador_Movimento.Troca_Vendedor1(Ordem_Vendedor_1)
        If Ordem_Vendedor_2 <> 0 Then Controlador_Movimento.Troca_Vendedor2(Ordem_Vendedor_2)
        If Ordem_Comissionado <> 0 Then Controlador_Movimento.Troca_Comissionado(Ordem_Comissionado)
        ' Screen and financial tab are prepared before the start control hides.
        ' ShowScreensAfterMovementStart is passed as the callback of the 300 ms hide animation.
        Prepara_Tela(Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1, Ordem_Tabela_Preco, Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2, Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado, Ordem_Caixa)
        Prepara_Aba_Financeiro()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_UC_Movimento_Inicio, 300, 0, True, AddressOf ShowScreensAfterMovementStart, False, Nothing)
        _UC_Movimento_Prod_Serv.Configurar(Me)
    End Sub

    ''' <summary>
    ''' Base behaviour runs the callback at once. Overrides can show a city/state message first and
    ''' then invoke Callback, which must not be Nothing.
    ''' </summary>
    Protected Overridable Sub Verificar_Mensagem_Cidade_Estado_Cli_For(Callback As Action)
        Callback.Invoke()
    End Sub

    ''' <summary>
    ''' Every customer change on the start control ends in Exibir_Mensagens_Cli_For, which does
    ''' nothing in this class unless a subclass overrides it.
    ''' </summary>
    Private Sub Trocou_Cliente() Handles _UC_Movimento_Inicio.Trocou_Cliente
        Exibir_Mensagens_Cli_For()
    End Sub

    Protected Overridable Sub Exibir_Mensagens_Cli_For()

    End Sub

#End Region

#End Region

End Class
