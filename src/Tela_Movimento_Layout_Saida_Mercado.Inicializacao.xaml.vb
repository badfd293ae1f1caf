' Sets up and drives the sale movement screen. The constructor builds the movement controller
' through an overridable factory, opens a blank record on it, and wires permission, configuration
' and combo-box mouse events, in that order. The remaining methods open docked sub-screens over
' Tela_Raiz and Tela_Em_Si through Modulo_Animacoes.Exibir_Tela: customer editors, delivery
' address, simplified exchange, shortcuts and the checkout queue. Several of these refuse to open
' while the database is offline. Stock effectivation, sale copy, close confirmation, screen
' preparation and record selection all read or reset Movimento_Alterado, which is the shared flag
' for unsaved changes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Recursos
Imports JaltaRio_Funcoes

Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements S9_Classes.ITEF_Envio_Nota

#Region "Variáveis"

    Dim _Carregou_Handler_Desefetivacao As Boolean = False
    ''' <summary>
    ''' Elements whose preview mouse-up has already passed once and that the mouse has not yet left.
    ''' FrameworkElement_MouseUp adds an element on its first mouse-up and swallows later ones while
    ''' it is listed. Each element removes itself on MouseLeave.
    ''' </summary>
    Private _Dicionario_Elementos As New List(Of FrameworkElement)
    'Exibir endereço completo no dados do cliente balcão
    Protected _Exibir_Endereco_Completo_Dados_Cliente_Balcao As Boolean = False

    'Ação a ser feita após impressão do ticket

    'Variável que verifica se está buscando foto do cliente
    Private _Buscando_Foto_Cli_For As Boolean = False

    'Variável que armazena o tipo da tela

    'Variaveis de checkout
    Protected _Iniciado_Receber As Boolean = False
    Protected _Iniciado_Gravacao As Boolean = False
    ''' <summary>
    ''' Set to True at the start of Efetiva_Estoque, before either of its branches runs.
    ''' </summary>
    Protected _Iniciado_Estoque As Boolean = False


    'UCs da tela

    Protected WithEvents _UC_Observacoes_Carne As New ObservacoesCarneControl


    'Controles da tela
#End Region

#Region "Construtor"

    ''' <summary>
    ''' Order matters here. InitializeComponent must run before the ViewBox step, which reads
    ''' Grid_Conteudo's first child. _Tipo_Tela must be set before the controller factory, which
    ''' passes it on. The controller must exist before Nova_Linha and before any handler is attached
    ''' to its permissions.
    ''' </summary>
    Public Sub New(ByVal Tipo_Tela As Enumerador.Movimento.Telas.Telas_Movimento)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' The scaling wrapper is applied only when the current user has the resize option enabled;
        ' otherwise the layout keeps its natural size.
        If Ambiente.Usuario_Atual.Instancia.Redimensionar_Telas_Shop9 Then
            Aplicar_ViewBox_Telas_Shop9()
        End If

        'Definindo o tipo da tela
        _Tipo_Tela = Tipo_Tela

        ' Overridable, so a derived screen can supply a different controller. The default reads
        ' _Tipo_Tela, which is why that field is assigned on the line above.
        _Controlador_Movimento = Instanciar_Controlador_Movimento()

        'Criando um novo movimento
        _Controlador_Movimento.Nova_Linha()

        ' Goes through the Controlador_Movimento property, which is valid only after
        ' _Controlador_Movimento is assigned above and has its first row from Nova_Linha.
        Instanciou_Controlador_Movimento(Controlador_Movimento)

        'Instanciando a tela de busca de Prod_Servs - Ok
        Instanciar_Tela_Prod_Serv()

        'Criando as instâncias das permisões
        _Permissoes_Email = New Classe_Movimento_Saidas_Permissoes_Email

        'Ligando o evento de busca de permissões especiais
        AddHandler Controlador_Movimento.Permissoes_Movimento.Validar_Permissao,
                    AddressOf Validar_Permissao_Especifica
        ' Both validation events are answered by the overridable handlers below, which open a
        ' modal release dialog for the requested permission or function.
        AddHandler Controlador_Movimento.Permissoes_Movimento.Validar_Funcao,
                    AddressOf Validar_Funcao_Especifica

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Combo_Outras_Opcoes.AddHandler(UIElement.PreviewMouseUpEvent, New RoutedEventHandler(AddressOf FrameworkElement_MouseUp))
        ' Together with the Combo_Outras_Opcoes hookup above, this uses the tunnelling
        ' PreviewMouseUp event. FrameworkElement_MouseUp therefore sees the click before the combo
        ' box's own handlers and can mark it handled.
        Combo_Desconto.AddHandler(UIElement.PreviewMouseUpEvent, New RoutedEventHandler(AddressOf FrameworkElement_MouseUp))
        Combo_Copiar_Saida.AddHandler(UIElement.PreviewMouseUpEvent, New RoutedEventHandler(AddressOf FrameworkElement_MouseUp))
        Combo_Email.AddHandler(UIElement.PreviewMouseUpEvent, New RoutedEventHandler(AddressOf FrameworkElement_MouseUp))
        Combo_Impressao.AddHandler(UIElement.PreviewMouseUpEvent, New RoutedEventHandler(AddressOf FrameworkElement_MouseUp))

        'Setando o datacontext
        Me.DataContext = Me
    End Sub

    ''' <summary>
    ''' The default controller is created with False and the screen type. TEF_Envio_Nota is pointed
    ''' at this screen, which implements ITEF_Envio_Nota, so the controller can call back into it
    ''' for note sending.
    ''' </summary>
    Protected Overridable Function Instanciar_Controlador_Movimento() As Classe_Movimento
        Dim Controlador_Mov_Temp As New Classe_Movimento_Saida_Tela_Saida_Especial(False, _Tipo_Tela)
        Controlador_Mov_Temp.TEF_Envio_Nota = Me
        Return Controlador_Mov_Temp
    End Function

    ''' <summary>
    ''' Overridable factory for the SAT sending screen. The default passes the root container and
    ''' the container to disable straight through.
    ''' </summary>
    Protected Overridable Function Instancia_Tela_Enviar_SAT(Container_Raiz As Grid, Container_Desabiltar As Grid) As Tela_Enviar_SAT
        Return New Tela_Enviar_SAT(Container_Raiz, Container_Desabiltar)
    End Function

    ''' <summary>
    ''' Função chamada quando o _Controlador_Movimento é instanciado.
    ''' Adiciona o handler de configurações carregadas e o de permissões recarregadas.
    ''' </summary>
    ''' <param name="Controlador">_Controlador_Movimento que foi instanciado.</param>
    Protected Overridable Sub Instanciou_Controlador_Movimento(ByVal Controlador As Classe_Movimento)
        'Adicionando o handler de configurações carregadas
        AddHandler Controlador_Movimento_Tela_Saida.Configuracoes_Carregadas,
                   AddressOf Controlador_Configuracoes_Carregadas
        'Adicionando o handler de verificação de permissão ao recarregar as permissões
        AddHandler Controlador_Movimento.Permissoes_Movimento.Permissoes_Recarregadas,
                    AddressOf Verificar_Permissao_Acesso_Formas_Pagamento
    End Sub

    ''' <summary>
    ''' Método executado após o carregamento das configurações.
    ''' Envia para a tela de configurações todas as propriedades, para modificação e atualização.
    ''' </summary>
    Protected Sub Controlador_Configuracoes_Carregadas()
        'Pegar todas as propriedades
        For Each Prop As Reflection.PropertyInfo In Controlador_Movimento.Configuracoes_Movimento.GetType().GetProperties()
            'Enviar para tela de configurações linha a atualização
            Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.Envia_Propriedade_Alterada(Prop.Name)
        Next
    End Sub

#End Region

#Region " Mostra_Oculta_Toggle_Button "

    ''' <summary>
    ''' Mouse-ups from a ToggleButton or a JaltaRioComboBox pass through untouched. For any other
    ''' source, the first mouse-up is let through and the element is recorded. Further mouse-ups on
    ''' it are marked Handled until the mouse leaves. Example: click item A and the event flows.
    ''' Click A again without moving away and the event is swallowed. Move out and back, and the
    ''' next click flows again.
    ''' </summary>
    Private Sub FrameworkElement_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If TypeOf e.OriginalSource Is Primitives.ToggleButton Then
        ElseIf TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioComboBox Then
        Else
            If _Dicionario_Elementos.Contains(CType(e.OriginalSource, FrameworkElement)) Then
                e.Handled = True
            Else
                Dim Elemento As FrameworkElement = CType(e.OriginalSource, FrameworkElement)
                ' Ao_Sair is declared as Nothing before the lambda is assigned, so the lambda can
                ' name itself in RemoveHandler. Each leave therefore detaches its own handler and
                ' does not pile up.
                Dim Ao_Sair As System.Windows.Input.MouseEventHandler = Nothing
                Ao_Sair = Sub(s, a)
                              'Libera o elemento da coleção
                              _Dicionario_Elementos.Remove(Elemento)
                              RemoveHandler Elemento.MouseLeave, Ao_Sair
                          End Sub
                ' The handler is attached before the element is listed, so a recorded element
                ' always has a way to leave the list.
                AddHandler Elemento.MouseLeave, Ao_Sair
                'Adiciona o elemento à coleção
                _Dicionario_Elementos.Add(CType(e.OriginalSource, FrameworkElement))
            End If
        End If
    End Sub

#End Region

#Region " ViewBox "

    ''' <summary>
    ''' Takes the first child of Grid_Conteudo, which must be a Grid, and fixes it at 1024x730. It
    ''' then places that grid in a Viewbox with Uniform stretch, which scales it keeping its aspect
    ''' ratio. Example: in a 1366x768 area the scale is min(1366/1024, 768/730) ≈ 1.052, giving
    ''' about 1077x768.
    ''' </summary>
    Private Sub Aplicar_ViewBox_Telas_Shop9()
        'Retira o conteúdo da tela para colocá-lo dentro de um ViewBox
        Dim Grid_Interno As Grid = CType(Grid_Conteudo.Children(0), Grid)
        ' Children are cleared before the grid becomes the Viewbox's child, because a WPF element
        ' can have only one visual parent.
        Grid_Conteudo.Children.Clear()
        Dim Caixa_Visualizacao As New Viewbox
        Grid_Interno.Height = 730
        Grid_Interno.Width = 1024
        Caixa_Visualizacao.Child = Grid_Interno
        Caixa_Visualizacao.Stretch = System.Windows.Media.Stretch.Uniform
        Grid_Conteudo.Children.Add(Caixa_Visualizacao)
    End Sub

#End Region

#Region " Permissões em Telas "

    ''' <summary>
    ''' Permissões Especiais
    ''' </summary>
    ''' <param name="e">Argumento Enviado pelo formulário que está tentanto requerer uma permissão específica</param>
    Protected Overridable Sub Validar_Permissao_Especifica(ByVal e As Permissoes_Movimento_Validar_EventArgs)
        'Abre a tela com o yellow flag
        Dim Ys As New Tela_Liberar_Movimento_Permissoes(CType(Controlador_Movimento.Permissoes_Movimento, S9_Classes.Permissoes).Tela, e)
        ' The permissions object is cast to S9_Classes.Permissoes to reach its Tela for the
        ' dialog. The dialog is opened with ShowDialog, so this handler returns only after the
        ' dialog closes.
        Ys.Cabecalho.Text = "Liberar " & Controlador_Movimento.Entrada_Saida
        Ys.ShowDialog()

    End Sub

    ''' <summary>
    ''' Permissões Especiais
    ''' </summary>
    ''' <param name="e">Argumento Enviado pelo formulário que está tentanto requerer uma permissão específica</param>
    Protected Overridable Sub Validar_Funcao_Especifica(ByVal e As Funcao_Movimento_Validar_EventArgs)
        'Abre a tela com o yellow flag
        Dim Ys As New Tela_Liberar_Movimento_Funcao(e)
        ' Same header pattern as the permission dialog, built from the movement's Entrada_Saida
        ' text.
        Ys.Cabecalho.Text = "Liberar " & Controlador_Movimento.Entrada_Saida
        Ys.ShowDialog()
    End Sub
#End Region

    ''' <summary>
    ''' Forwards only Ordem and Codigo of the given record to the start panel. Cli_For must not be
    ''' Nothing.
    ''' </summary>
    Public Sub Atribui_Cli_For_Tela_Inicio(ByVal Cli_For As S9_Classe_Dados.Cli_For)
        UC_Movimento_Inicio.Seta_Cliente(Cli_For.Ordem, Cli_For.Codigo)
    End Sub

#Region "    Adicionar_Cli_For "

    ''' <summary>
    ''' Opens the customer registration screen without its search step. It is placed inside
    ''' Container_Raiz, disables Container_Desabilitar, and uses a black backdrop with 46/99
    ''' margins. The action is then logged.
    ''' </summary>
    Public Overridable Sub Adicionar_Cli_For(Container_Raiz As Grid, Container_Desabilitar As Grid)
        'Cria a tela
        Dim Tela_Cadastro As New Tela_Cli_For

        'Adicionando handler
        AddHandler Tela_Cadastro.Gravou_Cli_For, Sub()
                                                 End Sub

        'Adicionando handler
        AddHandler Tela_Cadastro.Fechou_Tela, Sub()
                                              End Sub

        ' The type code starts as "C" and changes to "F" only when the operation's Entrada_Saida
        ' text parses to Tipos_Operacao.Saída.
        Dim Tipo As String = "C"


        If JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Operacao, String)(Controlador_Movimento.Controlador_Operacoes.Linha.Entrada_Saida, False) = Enumerador.Tipos_Operacao.Saída Then Tipo = "F"

        Tela_Cadastro.Exibir_Sem_Tela_Busca(Container_Raiz, Container_Desabilitar, Visibility.Visible, Tipo, False,
                                            Ambiente.Estilo_Borda_Fundo_Modulos.Acoplavel_Fundo_Preto, New Thickness(46, 99, 46, 99), Menu_Pai)
        ' The log call runs right after the screen is shown, whether or not anything is recorded
        ' later.
        Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Manipulou_Tela_Cadastro_Cliente, "Abriu Adicionar Cadastro de Clientes ", True, True)

    End Sub

#End Region

#Region "    Edita_Cli_For "

    ''' <summary>
    ''' With no callback given, focus goes back to the product search when the editor closes.
    ''' </summary>
    Protected Overridable Sub Edita_Cli_For()
        Edita_Cli_For(AddressOf FocusProdServSearch)
    End Sub

    Protected Overridable Sub Edita_Cli_For(Callback As Action)
        ' The offline check comes first, so no reload or editor creation happens in offline mode.
        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = True Then
            Me.Exibir_Dialogo("Atenção", "Não será possível alterar o cadastro do cliente quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        Dim Pode_Alterar_Nome As Boolean

        ' Reloads the customer row. Sub-tables are reloaded only when Acha1_Recarregar reports
        ' True, so the editor starts from fresh data.
        If Controlador_Movimento.Controlador_Cli_For.Acha1_Recarregar() Then
            Controlador_Movimento.Controlador_Cli_For.Localiza_Sub_Tabelas()
        End If
        ' Name editing is always switched off for this editor.
        Pode_Alterar_Nome = False

        'Cria a tela
        _UC_Edita_Cli_For = New UC_Edita_Cli_For_Movimento(Tela_Raiz, Tela_Em_Si, Controlador_Movimento.Controlador_Cli_For.Linha.Ordem, Controlador_Movimento.Controlador_Cli_For,
                                                           Ambiente.Estilo_Borda_Fundo_Modulos.Acoplavel_Fundo_Branco, Pode_Alterar_Nome)

        'Adicionando handler
        AddHandler _UC_Edita_Cli_For.Fechou_Tela, Sub()
                                                      ' The caller's callback runs only when the editor
                                                      ' raises Fechou_Tela, not when it opens.
                                                      Callback.Invoke
                                                  End Sub
        'Verificando tipos de operações para colocar obrigatório
        Dim Tipo_Operacao As Enumerador.Operacao_Saida = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False)

        ' Required fields depend on the operation type. Supply and rental orders require name, CPF
        ' and CNPJ. A sales quote requires CPF and CNPJ only when the branch flag is on and the
        ' total exceeds the branch limit. Example: limit 1000 with total 1500 makes them required;
        ' total 800 leaves nothing required.
        Select Case Tipo_Operacao
            Case Enumerador.Operacao_Saida.Pedido_Fornecimento, Enumerador.Operacao_Saida.Pedido_Locacao
                _UC_Edita_Cli_For.Nome.Requerido = True
                _UC_Edita_Cli_For.CPF.Requerido = True
                _UC_Edita_Cli_For.CNPJ.Requerido = True

            Case Enumerador.Operacao_Saida.Orçamento_Venda
                If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                    _UC_Edita_Cli_For.CPF.Requerido = True
                    _UC_Edita_Cli_For.CNPJ.Requerido = True
                End If
        End Select

        'Exibindo a tela
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Edita_Cli_For, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, AddressOf MoveFocusFromCustomerEditor, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Counter-customer form whose default close action focuses product search after the customer
    ''' step.
    ''' </summary>
    Protected Sub Edita_Cli_Balcao()
        Edita_Cli_Balcao(AddressOf FocusProdServSearchAfterCustomer)
    End Sub

    Protected Sub Edita_Cli_Balcao(Callback As Action)
        ' Starts with no field to focus. The cases below may replace it with one or two flags.
        Dim Foco_Inicial As ClientDataControl.Campos = ClientDataControl.Campos.Nenhum

        Select Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of Enumerador.Operacao_Saida, String)(Controlador_Movimento.Linha.Tipo_Operacao, False)
            Case Enumerador.Operacao_Saida.Pedido_Fornecimento, Enumerador.Operacao_Saida.Pedido_Locacao
                ' The two field flags are combined with Or, so both document and name are marked
                ' for the form.
                Foco_Inicial = ClientDataControl.Campos.Documento Or ClientDataControl.Campos.Nome
            Case Enumerador.Operacao_Saida.Orçamento_Venda
                ' Same threshold rule as in Edita_Cli_For: with the branch flag on and the summed
                ' final price above the branch limit, only the document field is flagged.
                If Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor_Maior AndAlso Controlador_Movimento.Linha.Preco_Final_Somado > Ambiente.Filial_Atual.Instancia.Nao_Importar_PV_Valor Then
                    Foco_Inicial = ClientDataControl.Campos.Documento
                End If
        End Select

        'Cria a tela
        Dim U As New ClientDataControl(Me, Foco_Inicial, _Exibir_Endereco_Completo_Dados_Cliente_Balcao)

        'Adicionando handler
        AddHandler U.Fechou_Tela, Sub()
                                      ' The callback waits for the form's Fechou_Tela event.
                                      Callback.Invoke
                                  End Sub

        'Exibindo a tela
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(U, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' When Verificar_Dados_Cliente returns True, an editor opens and the callback runs on its
    ''' close. Counter customers get the counter form and registered ones get the full editor.
    ''' Otherwise the callback runs at once.
    ''' </summary>
    Public Sub Chamar_Tela_Dados_Cliente_Se_Necessario(Callback As Action)
        If Verificar_Dados_Cliente() Then
            If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then Edita_Cli_Balcao(Sub() Callback.Invoke) Else Edita_Cli_For(Sub() Callback.Invoke)
        Else
            Callback.Invoke
        End If
    End Sub

    ''' <summary>
    ''' When an editor opens, this Task completes as soon as the editor is shown. The callback is
    ''' started later, on close, through a Sub lambda that does not await the Task it returns.
    ''' </summary>
    Public Async Function Chamar_Tela_Dados_Cliente_Se_Necessario(Callback As Func(Of Task)) As Task
        If Verificar_Dados_Cliente() Then
            If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then Edita_Cli_Balcao(Sub() Callback.Invoke) Else Edita_Cli_For(Sub() Callback.Invoke)
        Else
            ' Only on this path is the callback's Task awaited before the function completes.
            Await Callback.Invoke
        End If
    End Function
#Region " UC_Endereco_Entrega "

    ''' <summary>
    ''' Builds the delivery address view, strips its own border and style, and moves the shell's
    ''' back button into the view. It then shows everything inside a fixed 908x612 shell without a
    ''' confirm button.
    ''' </summary>
    Private Sub Chamar_UC_Endereco_Entrega()
        'Caso seja uma filial offline ele nem verifica os dados
        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = True Then
            Me.Exibir_Dialogo("Atenção", "Não será possível realizar entregas quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        'Força a atualização dos dados na tela
        Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Quantidade_Itens")
        Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Peso_Itens")

        'Abre tela com a movimentação de get e set de informações
        _UC_Endereco_Entrega = New DeliveryAddressView
        ' Configurar must run before Atualiza_Endereco, since the view's delivery controller is
        ' read right after it.
        _UC_Endereco_Entrega.Configurar(Me)
        _UC_Endereco_Entrega.Controlador_Movimento_Entrega.Atualiza_Endereco()

        'Foi solicitado para remover o backstyle da tela com o background verde clarito
        _UC_Endereco_Entrega.Margin = New Thickness(0)
        ' Clearing the style, zeroing the border and collapsing the texture lets the view blend
        ' into the host shell.
        _UC_Endereco_Entrega.Borda_Externa.Style = Nothing
        _UC_Endereco_Entrega.Borda_Externa.BorderThickness = New Thickness(0)
        _UC_Endereco_Entrega.Borda_Textura.Visibility = Visibility.Collapsed

        'Seleciona o transporte caso a linha já exista
        If Controlador_Movimento_Tela_Saida.Controlador_Movimento_Entrega.Linha.Ordem_Movimento <> 0 Then
            ' A nonzero Ordem_Movimento means a delivery row already exists, so its transport is
            ' preselected. For a new row (0), the grid is left without a selection.
            _UC_Endereco_Entrega.Grid_Transportes.SelectedItem = Controlador_Movimento.Controlador_Movimento_Entrega.Transporte_Selecionado
        End If

        'Cria tela para-acoplavel com a UC_Endereço
        Dim Tela_Endereco As New Tela_Shell_Layouts_Saida
        Tela_Endereco.Texto_Cabecalho.Text = "Endereço Entrega"
        Tela_Endereco.Grid_Host.Children.Add(_UC_Endereco_Entrega)
        Tela_Endereco.Grid_Host.Margin = New Thickness(0)
        Tela_Endereco.B_Confirmar.Visibility = Visibility.Collapsed
        Tela_Endereco.Height = 612
        Tela_Endereco.Width = 908
        Tela_Endereco.Faixa_Superior.Visibility = Visibility.Collapsed

        'Manipulando a posição do botão
        Dim Botao_Voltar As JaltaRioControls.JaltaRioButton = Tela_Endereco.B_Voltar
        Botao_Voltar.VerticalAlignment = VerticalAlignment.Bottom
        Botao_Voltar.HorizontalAlignment = HorizontalAlignment.Left
        ' The button is removed from the shell's container before being added to the view's
        ' container. WPF raises an error if an element is added while it still has a parent.
        Tela_Endereco.Container_Botoes.Children.Remove(Botao_Voltar)
        _UC_Endereco_Entrega.Container_Botoes.Children.Add(Botao_Voltar)

        'Eventos de click no botao
        AddHandler Tela_Endereco.B_Voltar.Click, Sub()

                                                 End Sub

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Endereco, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
#End Region

#Region " Chamar_UC_Troca_Simplificada "

    ''' <summary>
    ''' Runs five checks in order: offline, the PERMITE_TROCA_SIMPLIFICADA setting, a nonzero entry
    ''' operation, a nonzero chart of accounts, and the user's permission. The first failing check
    ''' shows its dialog and stops. Only when all pass is the exchange screen built.
    ''' </summary>
    Private Sub Chamar_UC_Troca_Simplificada()
        'verificando se o banco está offline
        If S9_Ambiente.Ambiente.Banco_Dados.Base_OffLine = True Then
            Me.Exibir_Dialogo("Atenção", "Não será possível realizar devoluções quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If
        'Verificando se a tela pode fazer troca simplificada
        If Not Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PERMITE_TROCA_SIMPLIFICADA Then

            Me.Exibir_Dialogo("Atenção", "Essa tela está configurada para não permitir trocas simplificadas.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        'Verifica se a operação de entrada existe
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA = 0 Then

            'Exibe dialogo
            Me.Exibir_Dialogo("Atenção", "O código da Operação de Entrada, a ser criada pela troca de mercadorias, não existe. Por favor, verifique na configuração da tela.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        'Verifica se o plano de contas existe
        If Controlador_Movimento_Tela_Saida.Configuracoes_Movimento.PLANO_CONTAS_TROCA_SIMPLIFICADA = 0 Then

            'Exibe dialogo
            Me.Exibir_Dialogo("Atenção", "O plano de contas configurado não existe. Por favor verifique na tela de configurações o plano de contas a ser utilizado na operação de entrada a criar na troca.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        'Verifica se o usuário possui a permissão de fazer troca simplificada
        If Not Controlador_Movimento_Tela_Saida.Permissoes_Movimento.VENDAS_PODE_TROCA_SIMPLIFICADA("O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para fazer troca simplificada.") Then
            Exibir_Dialogo("Atenção", _
                            "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para fazer troca simplificada.", _
                            Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
            Return
        End If

        ' The exchange screen receives this screen as its parent.
        _UC_Troca_Simplificada = New Tela_Troca_Simplificada(Me)

        _UC_Troca_Simplificada.Margin = New Thickness(0)
        _UC_Troca_Simplificada.Borda_Externa.BorderThickness = New Thickness(0)

        'Foi solicitado para remover o backstyle da tela com o background verde clarito
        _UC_Troca_Simplificada.Borda_Externa.Style = Nothing

        'Cria tela para-acoplavel com o _UC_Troca_Simplificada
        Dim Tela_Movimento As New Tela_Shell_Layouts_Saida

        Tela_Movimento.Texto_Cabecalho.Text = "Troca Simplificada"
        Tela_Movimento.Grid_Host.Children.Add(_UC_Troca_Simplificada)

        ' Confirm and back on the shell call the exchange screen's own Confirma_Troca and
        ' Fecha_Tela directly. The shell itself adds no logic.
        AddHandler Tela_Movimento.B_Confirmar.Click, AddressOf _UC_Troca_Simplificada.Confirma_Troca
        AddHandler Tela_Movimento.B_Voltar.Click, AddressOf _UC_Troca_Simplificada.Fecha_Tela

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Movimento, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' With unsaved changes, stock is effectivated and awaited, and a False result raises an
    ''' exception. The fiscal ticket is generated anew only when Fiscal_Integrado_v2 is on. Without
    ''' changes, the effectivate button flashes for 200 ms before the buttons swap. Being an Async
    ''' Sub, it cannot be awaited by callers.
    ''' </summary>
    Public Async Sub Efetiva_Estoque()
        _Iniciado_Estoque = True

        If _Controlador_Movimento.Movimento_Alterado Then
            If Not Await _Controlador_Movimento.Efetiva_Estoque(Desefetiva:=False, Necessita_Efetivacao:=False) Then Throw New Exception("Falha ao tentar efetivar o estoque.")
            If _Controlador_Movimento.Controlador_Checkout.Fiscal_Integrado_v2 Then
                _Controlador_Movimento.Controlador_Nota_Fiscal.Ver_Ticket.Gerar_Novo_ou_Substituir(Nota_Fiscal:=Controlador_Movimento.Controlador_Nota_Fiscal, Controlador_Cli_For:=Controlador_Movimento.Controlador_Cli_For, Gerar_Novo:=True)
            End If

            'Mostra na tela o botão de fazer desefetivação do estoque
            Acao_Efetivar_Estoque.Visibility = Visibility.Hidden
            Acao_Desefetivar_Estoque.Visibility = Visibility.Visible

            'Mostra na tela o botão enviar para SAT (NFC-e)
            Mostra_Oculta_Efetivacao()
        Else
            Acao_Efetivar_Estoque.Visibility = Visibility.Visible
            ' The 200 ms pause keeps the effectivate button visible briefly, so the swap is
            ' noticeable even though no work was done.
            Await Task.Delay(200)
            Acao_Efetivar_Estoque.Visibility = Visibility.Hidden
            Acao_Desefetivar_Estoque.Visibility = Visibility.Visible
        End If

        ' Raised after either branch, so bindings on Permite_Enviar_SAT are re-read once the
        ' buttons are in their final state.
        _Controlador_Movimento.Envia_Propriedade_Alterada("Permite_Enviar_SAT")
    End Sub

#Region "  Exibir_Tela_Atalho para Outras Opções"

    ''' <summary>
    ''' The shortcut screen is given this screen as Tela_Pai. The display call passes 100 where the
    ''' other screens here pass 300.
    ''' </summary>
    Protected Sub Exibir_Tela_Atalho()
        'Cria a tela
        Tela_Atalho = New Tela_Movimento_Atalho

        'Setando o parent
        Tela_Atalho.Tela_Pai = Me

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Atalho, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

#Region " Copiar Saídas "

    ''' <summary>
    ''' Copies the sale into a new one of the chosen operation, as the sale screen does: Orcamento keeps the
    ''' quote and makes the sale from it; a failure is shown, a copy is logged.
    ''' </summary>
    Private Async Function Copia_Saida(ByVal Ordem_Nova_Operacao As Integer, Optional Orcamento As Boolean = False, Optional Apagar_Orcamento As Boolean = False) As Task
        ' The target operation is read by Ordem from a context that is disposed right after the
        ' query. FirstOrDefault yields Nothing when no row matches.
        Dim Operacao As Operacoes
        Using DB = S9DbContext.Conectar_S9_Real()
            Operacao = DB.Set(Of Operacoes)().FirstOrDefault(Function(O) O.Ordem = Ordem_Nova_Operacao)
        End Using
        ' Read before the copy runs, so the log flag uses the value the sale had at that point.
        Dim Gera_Log = Controlador_Movimento.Linha.Efetivado_Financeiro
        Dim Status As JaltaRio_Funcoes.JaltaRioStatus = Await Controlador_Movimento_Tela_Saida.Efetua_Copia_Saida(Operacao, Orcamento, Apagar_Orcamento)
        ' A non-Nothing status means the copy failed. Its message is shown and the method exits
        ' before any log is written.
        If Status IsNot Nothing Then
            Exibir_Dialogo("Atenção", Status.Mensagem, Retorna_Objeto_Foco_Aba_Atual())
            Exit Function
        End If
        ' A quote copy is logged as a new record named after the operation's Descricao. A plain
        ' copy is logged as an action on an existing record.
        If Orcamento Then
            Grava_Log_V2(Util.Log.Enum.Acao_GRAVACAO_DESTINO.Criar_Novo_Registro, "Clicou em " & Operacao.Descricao, Gera_Log)
        Else
            Grava_Log_V2(Util.Log.Enum.Acao_INTERMEDIARIO.Operacao_Acontece_No_Registro_Que_Ja_Existe, "Clicou em copiar movimento.", Gera_Log)
        End If
    End Function

    ''' <summary>The copy button's operation choice copies the sale into that operation.</summary>
    Private Async Sub OnOperacaoSelected(Operacao As Operacoes)
        ' An empty choice does nothing. Otherwise the sale is copied with both quote flags at
        ' their False defaults.
        If Operacao Is Nothing Then Exit Sub
        Await Copia_Saida(Operacao.Ordem)
    End Sub

#End Region

#Region " Fechar_Tela "

    ''' <summary>
    ''' Returns True straight away when there are no unsaved changes. Otherwise it asks with "Não"
    ''' as the default and returns True for any answer other than "Não". Example: "Sim" returns True
    ''' and the screen closes; "Não" returns False.
    ''' </summary>
    Protected Overridable Function Confirma_Fechar_Tela() As Boolean
        'Verifica se o movimento não teve alterações
        If Controlador_Movimento.Movimento_Alterado Then
            If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?",
                                   B_Limpar, New String() {"Sim", "Não"},
                                   New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                   S9_Funcoes.Tamanhos_Dialogo_Modal.Normal) <> "Não" Then Return True Else Return False
        End If

        Return True
    End Function
#End Region

#Region "  Prepara_Tela "

    ''' <summary>
    ''' Prepares a new item row with the given price table, sellers and commissioned person, and
    ''' focuses product search. Movimento_Alterado is cleared last, so these defaults do not count
    ''' as unsaved changes in Confirma_Fechar_Tela.
    ''' </summary>
    Public Overridable Sub Prepara_Tela(ByVal Ordem_Vendedor_1 As Integer,
                                        ByVal Codigo_Vendedor_1 As Integer,
                                        ByVal Nome_Vendedor_1 As String,
                                        ByVal Ordem_Tabela_Preco As Integer,
                                        ByVal Ordem_Vendedor_2 As Integer,
                                        ByVal Codigo_Vendedor_2 As Integer,
                                        ByVal Nome_Vendedor_2 As String,
                                        ByVal Ordem_Comissionado As Integer,
                                        ByVal Codigo_Comissionado As Integer,
                                        ByVal Nome_Comissionado As String,
                                        ByVal Ordem_Caixa As Integer
                                        )
        ' Updates the effectivation controls before the item row is created.
        Mostra_Oculta_Efetivacao()
        'Cria linha nova
        Controlador_Movimento.Controlador_Itens.Nova_Linha()

        'Inicializa Padrões do Movimento
        Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Ordem_Tabela_Preco,
                                                                          Ordem_Vendedor_1,
                                                                          Ordem_Vendedor_2,
                                                                          Ordem_Comissionado,
                                                                          Codigo_Vendedor_1,
                                                                          Nome_Vendedor_1,
                                                                          Codigo_Vendedor_2,
                                                                          Nome_Vendedor_2,
                                                                          Codigo_Comissionado,
                                                                          Nome_Comissionado
                                                                          )
        'Força o foco
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()

        'Removendo o estado de alteração do movimento
        Controlador_Movimento.Movimento_Alterado = False

    End Sub
#End Region

#Region " Selecionar "
    ''' <summary>
    ''' Movimento_Alterado is cleared only when loading the record succeeds. On failure the flag
    ''' keeps its previous value.
    ''' </summary>
    Public Async Sub Selecionar(ByVal Ordem As Integer) Implements ITela_Movimento.Selecionar
        Dim U1 As Resultado_Acao = Await _Controlador_Movimento.Seleciona_Linha(Ordem)
        If U1.Resultado Then
            _Controlador_Movimento.Movimento_Alterado = False
        End If
    End Sub
#End Region

#Region " Inicia Rotina de Checkout para operador atribuído no movimento"
    ''' <summary>
    ''' An Ordem_Funcionario_Checkout of 0 means no checkout operator is assigned, and nothing
    ''' happens. If the operator is the current user, the record is released and replaced by a new
    ''' row. If it is another user, the employee queue screen is shown.
    ''' </summary>
    Protected Overridable Sub Inicia_Rotina_Checkout_Movimento()
        If Controlador_Movimento.Linha.Ordem_Funcionario_Checkout = 0 Then Return

        If Controlador_Movimento.Linha.Ordem_Funcionario_Checkout = Ambiente.Usuario_Atual.Instancia.Ordem Then

            'Envia mensagem
            Exibir_Dialogo("Atenção", "Você ja abriu esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " em outro computador.", Nothing, False, Nothing)

            'Desliga a flag de liberar movimento
            Controlador_Movimento.Controlador_Checkout.Libera_Movimento = False
            Me.Controlador_Movimento.Nova_Linha()

        Else
            Dim Tela_Fila_Checkout_Mov As Tela_Fila_De_Funcionarios
            'Cria tela da fila de funcionários do movimento
            Tela_Fila_Checkout_Mov = New Tela_Fila_De_Funcionarios_Movimento(Me)

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Fila_Checkout_Mov, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' AddNewLine runs when the queue screen raises Fechou_Tela. The handler is attached
            ' after the screen is displayed.
            AddHandler Tela_Fila_Checkout_Mov.Fechou_Tela, AddressOf AddNewLine


        End If
    End Sub
#End Region

End Class
